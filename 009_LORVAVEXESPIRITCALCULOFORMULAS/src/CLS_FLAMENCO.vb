' Computes pay concepts for one worker and period by reading capture fields and writing Total,
' Exento and Gravado on entries of a concepts collection looked up by code strings such as "01",
' "10" or "PGR1". Each public p_ function handles one concept and works only through side effects
' on that shared collection, the worker object and the global gPARAMS02 rates. Several of them add
' their total into PGR1, so running one twice in a pass counts it twice. The overtime function
' sums the tiempo-extra rows, then passes hours and days to three private helpers that each return
' a four-slot array of amount, exempt part and taxable part. Failures are shown in a MessageBox
' instead of being rethrown.
#Region " Importaciones "

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#End Region

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

#Region " Percepciones "

#Region " Sueldo "

    ''' <summary>
    ''' * Vigencia de sueldos
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="modo">Automatico (N), Formulario (M)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        ' Returns nothing; the result lives in the 01 and DVIG entries of mCONCEPTOS, and DVIG
        ' must already hold the period's days for the non-captured paths to price anything.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Three sources in priority order: an operator capture on 01 itself, then a
                    ' capture on DVIG, and otherwise the automatic calculation from the DVIG days.
                    If .Item("01").Capturado Then
                        ' *?* Capturado por el operador
                        If .Item("01").Cap1 <> 0 Then
                            ' * Se asigna la captura en dias
                            .Item("DVIG").Total = .Item("01").Cap1
                            ' Cap1 is taken as days and mirrored into DVIG: 7 days at a
                            ' SueldoDiario of 300 gives 2100. When Cap1 is zero, Cap2 is taken as
                            ' a ready amount instead.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' * Se asigna la captura en importe
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            ' A capture with both fields at zero pays nothing rather than falling
                            ' back to the automatic path.
                            .Item("01").Total = 0
                        End If
                    ' DVIG already holds the days here, so they are copied into 01's Cap1 and
                    ' priced at the current SueldoDiario.
                    ElseIf .Item("DVIG").Capturado Then
                        ' *?* Cuando se calcula directamente en periodo
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        ' *?* Calculo en automatico
                        .Item("01").Cap1 = .Item("DVIG").Total
                        ' *?* Recalcula sueldo diario
                        mTRABAJADOR.LoadKardexBasico()
                        ' LoadKardexBasico runs first so the salary data is reloaded. Because And
                        ' does not short-circuit, GetValidaSueldosVigenciaMovimiento is called
                        ' even when modo is not "N". The movement-based path is used only in
                        ' automatic mode (N) when that check passes; otherwise the days in Cap1
                        ' are priced at SueldoDiario.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                            ' *?* Consulta los movimiento en el periodo que tengan efecto de Cambio de Sueldo
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            ' In this path vig_sueldo_diario, filled by the previous call from the
                            ' period's salary-change movements, becomes the whole amount and is
                            ' not multiplied by the days in Cap1.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            'SUELDO DIARIO ESTA CONSIDERANDO PRIMA DE ANTIGUEDAD QUE NO DEBE CONSIDERARSE PARA CALCULO,
                            'EN CALCULO MANUAL EL SUELDO SE MODIFIACA PRIMERO
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    ' Salary has no exempt part, so Gravado always equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                End With
            End With
        Catch ex As Exception
            ' Errors are only displayed; the caller continues as if the function had finished.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Permiso por paternidad "
    '*
    '* FECHA : 17/AGO/2021
    '*      *
    '*   Debido a la reforma de ley de seguro social que da derecho a 5 dias de permiso por
    '*   paternidad, se habilita este apartado en el modulo de formulas para que se cubrir
    '*   este pago. Nuevo concepto 02-P
    '*     *
    '*   Nota : Se considera este concepto como sueldo normal.
    '*       *

    ''' <summary>
    ''' * Permiso por paternidad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only mCONCEPTOS and the worker's SueldoDiario feed the result, which is written into the
        ' 02P entry.
        Try
            With mCONCEPTOS("02P")
                ' *?* Verifica si es capturado por el operador
                If .Capturado Then
                    ' A captured Cap1 is taken as an amount, not as days; a capture left at zero
                    ' sets the concept to zero.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' *?* A traves de incidencia
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' Without a capture, the days in DPXP are copied into Cap1 and priced at
                    ' SueldoDiario: 2 days at 350 gives 700.
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                ' The whole amount is taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Bonificacion Anual "

    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 becomes Total; with all three at zero,
                ' Total keeps whatever it held before this call.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 accumulates across concepts, so this must run once per calculation pass.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Cuartos Extras "

    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured nonzero Cap1 sets Total, as a count times the
                ' gPARAMS02.CuartosExtras rate: 3 at a rate of 150 gives 450. Otherwise Total
                ' keeps its prior value and is still added to PGR1.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture sets Total, taken directly from Cap1; otherwise the existing
                ' Total is carried into PGR1.
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Dias Pendientes "

    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pending days come from an operator capture on DPEND or, failing that, from the
                ' worker's last movement. In both cases concept 05 gets the days in Cap1 and days
                ' times SueldoDiario in Total.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    ' Automatic only when nothing was paid in the previous period and the last
                    ' movement is an A or R dated inside the previous period's start and end
                    ' dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' A DayOfYear interval counts whole days between the dates: a movement
                            ' on the 10th with the period starting on the 16th gives 6 days, and
                            ' at a SueldoDiario of 300 an amount of 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                End If
                ' A capture on 05 itself overrides whatever the day calculation produced with the
                ' amount in Cap2.
                If .Item("05").Capturado Then
                    .Item("05").Total = .Item("05").Cap2
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Comisiones "

    Public Function p_06_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same priority as the annual bonus: the first nonzero capture field wins, and all
                ' zero leaves Total unchanged before it is added to PGR1.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Horas Extra "

    ''' <summary>
    ''' * OT 364 * Verificando las nuevas sumatorias de semana 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSHrs"></param>
    ''' <remarks></remarks>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TOTALES_CONSULTA As CLS_TIEMPoEXTRA

        Dim Hrs As Double
        Dim HrsAntes00, HrsAntes01 As Double
        ' Each helper returns four slots: 0 is the amount, 1 the exempt part and 2 the taxable
        ' part; slot 3 is never filled.
        Dim arrSUB_Horas00() As Double, arrSUB_Horas01() As Double, arrSUB_Festivo() As Double, arrSUB_Descanso() As Double
        Dim HE As Double
        Dim Exentos_01 As Integer
        Dim Factor As Double
        ' Holds an operator capture of triple hours, saved before concept 11 is cleared below.
        Dim HrsCap11 As Double

        ' Without tiempo-extra rows nothing is reset or computed.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mCONCEPTOS
                ' 10, EX10, 11 and BIMS are zeroed so the += updates below start from zero on
                ' every run.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0

                .Item("EX10").Total = 0

                ' Cap1 of 11 is read before it is zeroed; afterwards the only trace of the capture
                ' is HrsCap11.
                If .Item("11").Capturado Then HrsCap11 = .Item("11").Cap1
                .Item("11").Cap1 = 0
                .Item("11").Total = 0

                .Item("BIMS").Total = 0

                TOTALES_CONSULTA = New CLS_TIEMPoEXTRA
                Dim ITEM_CONSULTADO As CLS_TIEMPoEXTRA

                ' Sums each row's current, previous-period and total counts for rest days,
                ' holidays and overtime into one totals object; ClavePeriodo ends as the last
                ' row's value.
                For Each ITEM_CONSULTADO In mCONCEPTOSHrs
                    TOTALES_CONSULTA.DescansoActuales += ITEM_CONSULTADO.DescansoActuales
                    TOTALES_CONSULTA.DescansoAnteriores += ITEM_CONSULTADO.DescansoAnteriores
                    TOTALES_CONSULTA.DescansoTotal += ITEM_CONSULTADO.DescansoTotal

                    TOTALES_CONSULTA.FestivoActual += ITEM_CONSULTADO.FestivoActual
                    TOTALES_CONSULTA.FestivoAnteriores += ITEM_CONSULTADO.FestivoAnteriores
                    TOTALES_CONSULTA.FestivoTotal += ITEM_CONSULTADO.FestivoTotal

                    TOTALES_CONSULTA.HorasExtraActuales += ITEM_CONSULTADO.HorasExtraActuales
                    TOTALES_CONSULTA.HorasExtraAnteriores += ITEM_CONSULTADO.HorasExtraAnteriores
                    TOTALES_CONSULTA.HorasExtraTotales += ITEM_CONSULTADO.HorasExtraTotales

                    TOTALES_CONSULTA.ClavePeriodo = ITEM_CONSULTADO.ClavePeriodo

                    ' Total is reused as a counter. It rises by one each time a row's Semana
                    ' differs from the previous row's, and the first row is compared with the
                    ' Semana that a new CLS_TIEMPoEXTRA starts with.
                    TOTALES_CONSULTA.Total += IIf(TOTALES_CONSULTA.Semana = ITEM_CONSULTADO.Semana, 0, 1)
                    TOTALES_CONSULTA.Semana = ITEM_CONSULTADO.Semana

                Next

                ' * Se checan los casos en los que es semana truncada para el calculo y 
                ' * para el exento

                Hrs = 0
                ' Hours up to 18 go to the double-pay concept 10, and any excess goes to the
                ' triple concept 11.
                Exentos_01 = 18
                ' Factor is 2 when at least one week change was counted and 1 otherwise. The
                ' helpers receive it as their exempt multiplier nExentos, and Total is then
                ' cleared so it no longer holds the count.
                Factor = IIf(TOTALES_CONSULTA.Total > 0, 2, 1) ' *
                TOTALES_CONSULTA.Total = 0

                ' Non-truncated weeks use the current-period counts. Truncated weeks use the
                ' previous-period counts and call each helper twice, feeding part of the first
                ' result into the second.
                If Not TOTALES_CONSULTA.IsSemanaTrunca Then

                    ' Example: 20 current hours puts 18 into concept 10 and 2 into concept 11,
                    ' unless HrsCap11 replaces those 2.
                    If TOTALES_CONSULTA.HorasExtraActuales > Exentos_01 Then
                        Hrs = Exentos_01

                        ' Slot 1 goes to both EX10 and the concept's Exento, and slot 2 goes to
                        ' PGR1.
                        arrSUB_Horas00 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs,
                                                                    0, Factor,
                                                                    mCONCEPTOS("10").Exento_UMA)
                        .Item("10").Cap1 += Hrs
                        .Item("10").Total += arrSUB_Horas00(0)
                        .Item("EX10").Total += arrSUB_Horas00(1)
                        .Item("PGR1").Total += arrSUB_Horas00(2)
                        '*
                        '* Se agrega la sumatoria de 10 y EX para futuras restas **
                        '*
                        .Item("10").Exento += arrSUB_Horas00(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Hrs = TOTALES_CONSULTA.HorasExtraActuales - Exentos_01
                        If HrsCap11 <> 0 Then
                            ' A captured triple-hours value wins over the hours derived from the
                            ' excess.
                            Hrs = HrsCap11
                        End If
                        arrSUB_Horas01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs)
                        .Item("11").Cap1 += Hrs
                        .Item("11").Total += arrSUB_Horas01(0)
                        .Item("PGR1").Total += arrSUB_Horas01(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        ' At or under 18 hours, all hours go to concept 10, and concept 11 is
                        ' computed only if the operator captured triple hours.
                        Hrs = TOTALES_CONSULTA.HorasExtraActuales

                        arrSUB_Horas00 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs,
                                                                    0, Factor,
                                                                    mCONCEPTOS("10").Exento_UMA)

                        .Item("10").Cap1 += Hrs
                        .Item("10").Total += arrSUB_Horas00(0)
                        .Item("EX10").Total += arrSUB_Horas00(1)
                        .Item("PGR1").Total += arrSUB_Horas00(2)
                        ' *
                        ' * Se agrega la sumatoria de 10 y EX para futuras restas **
                        ' *
                        .Item("10").Exento += arrSUB_Horas00(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        If HrsCap11 <> 0 Then
                            Hrs = HrsCap11
                            arrSUB_Horas01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs)
                            .Item("11").Cap1 += Hrs
                            .Item("11").Total += arrSUB_Horas01(0)
                            .Item("PGR1").Total += arrSUB_Horas01(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If

                    End If

                    ' With Cap2 captured, the holiday Total is the captured amount, but the exempt
                    ' split is still computed from the holiday count, so Gravado is Cap2 minus
                    ' that exempt part.
                    If .Item("17").Cap2 <> 0 Then ' * Verifica si se capturo en el formulario
                        Hrs = TOTALES_CONSULTA.FestivoActual
                        arrSUB_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs,
                                                      arrSUB_Horas00(1), Factor,
                                                      mCONCEPTOS("17").Exento_UMA)
                        .Item("17").Total = .Item("17").Cap2

                        .Item("EX17").Total += arrSUB_Festivo(1)
                        .Item("PGR1").Total += arrSUB_Festivo(2)

                        ' * Se agrega la sumatoria de 17 y EX para futuras restas **
                        .Item("17").Exento += arrSUB_Festivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else
                        Hrs = TOTALES_CONSULTA.FestivoActual
                        arrSUB_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs,
                                                      arrSUB_Horas00(1), Factor,
                                                      mCONCEPTOS("17").Exento_UMA)
                        .Item("17").Cap1 += Hrs
                        .Item("17").Total += arrSUB_Festivo(0)
                        .Item("EX17").Total += arrSUB_Festivo(1)
                        .Item("PGR1").Total += arrSUB_Festivo(2)
                        ' * Se agrega la sumatoria de 17 y EX para futuras restas **
                        .Item("17").Exento += arrSUB_Festivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                    ' Rest days are priced per day at double SueldoDiario by SUB_DESCANSO_, and
                    ' the result is stored the same way as overtime.
                    Hrs = TOTALES_CONSULTA.DescansoActuales
                    arrSUB_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs,
                                                    arrSUB_Horas00(1) + arrSUB_Festivo(1), Factor,
                                                    mCONCEPTOS("18").Exento_UMA)
                    .Item("18").Cap1 += Hrs
                    .Item("18").Total += arrSUB_Descanso(0)
                    .Item("EX18").Total += arrSUB_Descanso(1)
                    .Item("PGR1").Total += arrSUB_Descanso(2)
                    ' * Se agrega la sumatoria de 18 y EX para futuras restas **
                    .Item("18").Exento += arrSUB_Descanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                Else
                    ' The first call is priced with a zero previous amount. Its exempt slot is
                    ' passed as MontoAnterior to a second call, and only the second result is
                    ' stored.
                    If TOTALES_CONSULTA.HorasExtraAnteriores > Exentos_01 Then
                        Hrs = Exentos_01
                        arrSUB_Horas00 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs,
                                                                    0, Factor,
                                                                    mCONCEPTOS("10").Exento_UMA)
                        HrsAntes00 = arrSUB_Horas00(0)
                        HE = arrSUB_Horas00(1)
                        HrsAntes01 = arrSUB_Horas00(2)
                        arrSUB_Horas00 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs,
                                                                    HE, Factor,
                                                                    mCONCEPTOS("10").Exento_UMA)
                        .Item("10").Cap1 += Hrs
                        .Item("10").Total += arrSUB_Horas00(0)
                        .Item("EX10").Total += arrSUB_Horas00(1)
                        .Item("PGR1").Total += arrSUB_Horas00(2)
                        .Item("10").Exento += arrSUB_Horas00(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Hrs = TOTALES_CONSULTA.HorasExtraAnteriores - Exentos_01
                        '**OT 364
                        arrSUB_Horas01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs)
                        Dim monto01 = arrSUB_Horas01(0)
                        Dim monto02 = arrSUB_Horas01(1)
                        Dim monto03 = arrSUB_Horas01(2)
                        .Item("11").Cap1 += Hrs
                        .Item("11").Total += arrSUB_Horas01(0)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        Hrs = TOTALES_CONSULTA.HorasExtraAnteriores
                        arrSUB_Horas00 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs,
                                                                    0, Factor,
                                                                    mCONCEPTOS("10").Exento_UMA)
                        HrsAntes00 = arrSUB_Horas00(0)
                        HE = arrSUB_Horas00(1)
                        HrsAntes01 = arrSUB_Horas00(2)
                        arrSUB_Horas00 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs,
                                                                    HE, Factor,
                                                                    mCONCEPTOS("10").Exento_UMA)
                        .Item("10").Cap1 += Hrs
                        .Item("10").Total += arrSUB_Horas00(0)
                        .Item("EX10").Total += arrSUB_Horas00(1)
                        .Item("PGR1").Total += arrSUB_Horas00(2)
                        .Item("10").Exento += arrSUB_Horas00(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                    ' A captured holiday amount replaces the calculation. An all-zero four-slot
                    ' array takes the helper result's place, so the exempt and rest-day lines
                    ' below add nothing from holidays.
                    If .Item("17").Cap2 <> 0 Then ' * Verifica si se capturo en el formulario
                        .Item("17").Total = .Item("17").Cap2
                        arrSUB_Festivo = New Double(3) {}
                    Else
                        Hrs = TOTALES_CONSULTA.FestivoAnteriores
                        arrSUB_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs,
                                                      arrSUB_Horas00(1), Factor,
                                                      mCONCEPTOS("17").Exento_UMA)
                        HrsAntes00 = arrSUB_Festivo(0)
                        HE = arrSUB_Festivo(1)
                        HrsAntes01 = arrSUB_Festivo(2)
                        ' The second call receives the first call's amount (slot 0) as
                        ' MontoAnterior.
                        arrSUB_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs,
                                                      HrsAntes00, Factor,
                                                      mCONCEPTOS("17").Exento_UMA)
                        .Item("17").Cap1 += Hrs
                        .Item("17").Total += arrSUB_Festivo(0)
                        .Item("EX17").Total += arrSUB_Festivo(1)
                        .Item("PGR1").Total += arrSUB_Festivo(2)

                    End If
                    .Item("17").Exento += arrSUB_Festivo(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Hrs = TOTALES_CONSULTA.DescansoAnteriores
                    arrSUB_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs,
                                                    arrSUB_Horas00(1) + arrSUB_Festivo(1), Factor,
                                                    mCONCEPTOS("18").Exento_UMA)
                    HrsAntes00 = arrSUB_Descanso(0)
                    HE = arrSUB_Descanso(1)
                    HrsAntes01 = arrSUB_Descanso(2)
                    ' As with holidays, the second call receives the first call's amount as
                    ' MontoAnterior, and only its result is stored.
                    arrSUB_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs,
                                                    HrsAntes00, Factor,
                                                    mCONCEPTOS("18").Exento_UMA)
                    .Item("18").Cap1 += Hrs
                    .Item("18").Total += arrSUB_Descanso(0)
                    .Item("EX18").Total += arrSUB_Descanso(1)
                    .Item("PGR1").Total += arrSUB_Descanso(2)
                    .Item("18").Exento += arrSUB_Descanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End If

                ' EXEN is not cleared here, so the exempt totals of 10, 17 and 18 are added to
                ' whatever it already holds.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calculo de horas extras triples
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="Horas">Horas extras triples</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Slot 0 is the triple pay, an hourly rate of SueldoDiario over 8 times 3: 5 hours at 400
        ' gives 750. The whole amount goes to slot 2 as taxable and slot 1 stays 0; zero or
        ' negative hours return an all-zero array.
        Dim arr_Calculo(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    arr_Calculo(0) = (.SueldoDiario / 8) * 3 * Horas
                    arr_Calculo(2) = arr_Calculo(0)
                    arr_Calculo(2) = arr_Calculo(0)
                End If
                Return arr_Calculo
            End With
        Catch ex As Exception
            ' After an exception the function returns Nothing, so a caller that indexes the result
            ' fails inside its own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo de horas extras dobles en periodo anterior
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="Horas">Horas extras dobles</param>
    ''' <param name="MontoAnterior">Monto pagado en periodos anteriores</param>
    ''' <param name="nExentos">UMAS</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Dim LimiteExento As Double
        Dim arr_Calculo(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' The exempt cap is five days of the UMA or minimum-wage rate, chosen by
                    ' ExentoUMA, times nExentos (the caller's Factor of 1 or 2). At a rate of 100
                    ' and a Factor of 2 the cap is 1000.
                    LimiteExento = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * nExentos
                    ' Double pay at an hourly rate of SueldoDiario over 8: 18 hours at 400 gives
                    ' 1800.
                    arr_Calculo(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' Workers at or below the minimum wage get the whole amount exempt and nothing
                    ' taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arr_Calculo(1) = arr_Calculo(0)
                    Else
                        ' Otherwise half the amount is exempt up to the cap. Under a 1000 cap,
                        ' 1800 gives 900 exempt and 900 taxable, while 2400 gives 1000 exempt and
                        ' 1400 taxable.
                        If (arr_Calculo(0) / 2) <= LimiteExento Then
                            arr_Calculo(1) = (arr_Calculo(0) / 2)
                            arr_Calculo(2) = (arr_Calculo(0) / 2)
                        Else
                            arr_Calculo(1) = LimiteExento
                            arr_Calculo(2) = arr_Calculo(0) - LimiteExento
                        End If
                    End If
                End If
                Return arr_Calculo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double, ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim LimiteExento As Double
        Dim arr_Calculo(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    ' Same cap as the overtime helper, but nExentos arrives as a Double.
                    LimiteExento = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * nExentos
                    ' Priced per day, not per hour: 2 days at 400 give 1600, split by the same
                    ' minimum-wage and half-up-to-the-cap rules.
                    arr_Calculo(0) = .SueldoDiario * 2 * Dias
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arr_Calculo(1) = arr_Calculo(0)
                    Else
                        If (arr_Calculo(0) / 2) <= LimiteExento Then
                            arr_Calculo(1) = (arr_Calculo(0) / 2)
                            arr_Calculo(2) = (arr_Calculo(0) / 2)
                        Else
                            arr_Calculo(1) = LimiteExento
                            arr_Calculo(2) = arr_Calculo(0) - LimiteExento
                        End If
                    End If
                End If
                Return arr_Calculo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double, ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim LimiteExento As Double
        Dim arr_Calculo(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim Factor As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' The passed nExentos is replaced by the day count rounded up: 1.5 days gives
                    ' 2 and 3 days gives 3, so the cap is five days of the rate per started day.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    LimiteExento = (Factor * 5) * nExentos
                    ' The amount is SueldoDiario times 2 per day, then split exactly as in
                    ' SUB_DESCANSO_.
                    arr_Calculo(0) = .SueldoDiario * 2 * Dias
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arr_Calculo(1) = arr_Calculo(0)
                    Else
                        If (arr_Calculo(0) / 2) <= LimiteExento Then
                            arr_Calculo(1) = (arr_Calculo(0) / 2)
                            arr_Calculo(2) = (arr_Calculo(0) / 2)
                        Else
                            arr_Calculo(1) = LimiteExento
                            arr_Calculo(2) = arr_Calculo(0) - LimiteExento
                        End If
                    End If
                End If
                Return arr_Calculo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region


End Class
