' Computes one worker's payroll earnings for a period by writing Total, Exento and Gravado into a
' collection of concepts keyed by codes such as "01", "03", "10", "17" and "18". Each public p_
' routine takes a captured value (Capturado, Cap1 to Cap3) or derives an amount from the worker's
' daily salary and the global parameters in gPARAMS02, and several of them add their Total into
' "PGR1". The collection is the shared state: "01" and "01C" read the day count in "DVIG", "02P"
' reads "DPXP", and "05" reads "DPEND", so those concepts must hold their values before these
' routines run. PGR1 is summed with +=, so running a routine twice adds its amount twice. The
' overtime routine walks the overtime records and calls private helpers that split an amount into
' total, exempt and remaining parts, capped at five daily minimum-wage or UMA units.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports CapaNegocios
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fomula para el calculo del sueldo.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="modo"></param>
    ''' <remarks></remarks>
    Public Function p_01_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, modo As String)
        ' The salary comes from one of three sources. These are captured days in Cap1 times the
        ' daily salary, a captured amount in Cap2, or, when "01" is not captured, the day count
        ' held in "DVIG". The function has no Return, so it yields Nothing, and its results live
        ' only in the collection.
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    ' Captured days take priority over a captured amount, and they also overwrite
                    ' DVIG.Total, so later readers of "DVIG" see the captured days; for example
                    ' Cap1 7 with SueldoDiario 300 gives DVIG 7 and a total of 2100.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap2 is taken as a finished amount and is not multiplied by the
                            ' daily salary; with both Cap1 and Cap2 at zero the salary is zero.
                            If .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        End If
                    Else
                        ' A captured "DVIG" supplies the day count, which is copied into Cap1 so
                        ' the concept shows the days that were paid.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap1 is set from DVIG before the validity check so the fallback on
                            ' the else branch below can multiply by it.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And evaluates both operands, so the validity check runs even
                            ' when modo is not "N". The salary in force during the period is used
                            ' only in mode "N", and in that case the total is vig_sueldo_diario as
                            ' set by the movement call, not days times salary.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' Salary is treated as fully taxable, so Gravado always equals Total here.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' Accumulated into PGR1 with +=, so the salary enters it once per call.
                    .Item("PGR1").Total += .Item("01").Total
                End With

            End With
        Catch ex As Exception
            ' The message names the routine and nothing is rethrown, so the concept may be left
            ' partly updated and the caller goes on.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The contingency salary is neither added to PGR1 nor dependent on the worker's own daily
    ''' salary.
    ''' </summary>
    Function p_01C_Sueldo_Contingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, modo As String)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is used as the amount itself.
                If .Item("01C").Capturado = True Then
                    .Item("01C").Total = .Item("01C").Cap1
                Else
                    ' Without a capture, the minimum wage is paid per day in "DVIG"; for example 7
                    ' days at 200 gives 1400.
                    .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total
                End If
                ' Fully taxable: Exento 0, Gravado equals Total.
                .Item("01C").Exento = 0
                .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " + ex.Message)
        End Try
    End Function

    '''*****************************</CONCEPTO FOX>************************************************ 
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured Cap1 is an amount here, unlike "01" where it counts days. Uncaptured leave is
        ' paid from the day count in "DPXP", and the result is not added to PGR1.
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP days are copied into Cap1 for display and multiplied by the daily
                    ' salary; 5 days at 300 gives 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without looking at Capturado. For example Cap1
    ''' 0, Cap2 500, Cap3 800 gives 500, and if all are zero Total keeps whatever it already held.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' p_03_COMISIONES_ writes the same concept "03" by the same rule, so each call of
                ' either routine adds the same Total into PGR1 again.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured, nonzero Cap1 sets the total, as quantity times gPARAMS02.CuartosExtras; 2
    ''' times 150 gives 300.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                ' When nothing is captured, Total keeps its prior value, and that value is still
                ' added to PGR1.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the amount; otherwise the existing Total is kept and still summed
    ''' into PGR1.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado = True Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays days left over from the previous period through "05", with the day count kept in
    ''' "DPEND".
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured, nonzero Cap1 sets the days; a capture of zero leaves "05" as it was.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Without a capture, days are derived only for a worker with no earnings in
                    ' the previous period whose last movement is "A" or "R". That movement must
                    ' also fall inside the previous period's dates; And and Or here evaluate every
                    ' operand.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts days from the movement date to the current period start; a
                            ' movement on the 10th with a period starting on the 16th gives 6
                            ' days, which at 300 a day pays 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    End If
                End If
                ' Fully taxable, and added to PGR1 whether or not a value was derived this call.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1 to Cap3 as p_03_BONIFICACION_ANUAL_, on the same concept
    ''' "03".
    ''' </summary>
    Public Function p_03_COMISIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the overtime collection is Nothing the routine does nothing and every concept keeps its
    ''' values. Otherwise each record adds to concepts "10" (double hours), "11" (triple hours),
    ''' "17" and "18", with their exempt parts in EX10, EX17 and EX18.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mCONCEPTOS
                    ' These totals are zeroed because the loop adds with +=. "17", "18", the EX17
                    ' and EX18 totals, and Exento and Gravado of "10" are not reset here, so they
                    ' add onto whatever they held.
                    .Item("10").Cap1 = 0
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    ' The captured triple hours are saved before "11" is zeroed, so the capture
                    ' survives the reset and can be applied to one record.
                    Dim HorasTriplesCapturadas As Double = .Item("11").Cap1
                    .Item("11").Cap1 = 0
                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0  ' BONO POR ISSS

                    ' One accumulator is reused across records, and each field is overwritten per
                    ' record except HorasExtraTotales, which keeps summing.
                    Dim mTIEMPoEXTRAx As New CLS_TIEMPoEXTRA

                    For Each mTIEMPoEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                        With mTRABAJADOR

                            mTIEMPoEXTRAx.DescansoActuales = mTIEMPoEXTRA.DescansoActuales
                            mTIEMPoEXTRAx.DescansoAnteriores = mTIEMPoEXTRA.DescansoAnteriores
                            mTIEMPoEXTRAx.DescansoTotal = mTIEMPoEXTRA.DescansoTotal
                            mTIEMPoEXTRAx.FestivoActual = mTIEMPoEXTRA.FestivoActual
                            mTIEMPoEXTRAx.FestivoAnteriores = mTIEMPoEXTRA.FestivoAnteriores
                            mTIEMPoEXTRAx.FestivoTotal = mTIEMPoEXTRA.FestivoTotal
                            mTIEMPoEXTRAx.HorasExtraActuales = mTIEMPoEXTRA.HorasExtraActuales
                            mTIEMPoEXTRAx.HorasExtraAnteriores = mTIEMPoEXTRA.HorasExtraAnteriores
                            mTIEMPoEXTRAx.HorasExtraTotales += mTIEMPoEXTRA.HorasExtraTotales

                            mTIEMPoEXTRAx.ClavePeriodo = mTIEMPoEXTRA.ClavePeriodo
                            ' On the first record, Semana is compared against the accumulator's
                            ' default value.
                            mTIEMPoEXTRAx.Total = IIf(mTIEMPoEXTRAx.Semana <> mTIEMPoEXTRA.Semana, 1, 0)  'EN CASO DE QUE SE TENGA QUE QUITAR LA SEMANA TRUNCA ACUMULADA, SI ES VERDADERO = 1 SINO 0 
                            mTIEMPoEXTRAx.Semana = mTIEMPoEXTRA.Semana

                        End With
                        ' This clears only the loop variable; the record in the collection is
                        ' unaffected.
                        mTIEMPoEXTRA = Nothing

                        ' The first 9 hours of a record are paid at double rate and any hours
                        ' above that at triple. For example, 12 hours at SueldoDiario 400 gives
                        ' 400/8*2*9 = 900 plus 400/8*3*3 = 450.
                        Dim Factor As Integer = 9
                        ' Dias = 1 is passed as the helper's exempt multiplier, so the
                        ' double-hours cap is five units for each call.
                        Dim Dias As Double = 1
                        Dim MontoAnterior As Double = 0
                        Dim MontoActual As Double = 0
                        Dim MontoAnteriorEx As Double = 0
                        ' Passed to the holiday and rest helpers by value; the holiday helper
                        ' replaces it with its own rounded day count.
                        Dim nExentos As Integer = 1

                        Dim MontoHorasSimples As Double()
                        Dim MontoHorasTriples As Double()
                        Dim MontoFestivo As Double()
                        Dim MontoDescanso As Double()

                        mTIEMPoEXTRAx.Total = 0

                        Dim HorasExtraActuales As Double = 0

                        ' A non-truncated week uses the current-period counts (Actual), and a
                        ' truncated one uses the previous-period counts (Anteriores).
                        If mTIEMPoEXTRAx.IsSemanaTrunca = False Then

                            If mTIEMPoEXTRAx.HorasExtraActuales > Factor Then
                                HorasExtraActuales = Factor
                                ' The helper returns total in (0), exempt in (1) and the rest in
                                ' (2); the exempt part feeds EX10 and Exento, and Gravado receives
                                ' total minus exempt.
                                MontoHorasSimples = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraActuales, 0, Dias, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += HorasExtraActuales
                                .Item("10").Total += MontoHorasSimples(0)
                                .Item("EX10").Total += MontoHorasSimples(1)
                                .Item("10").Exento += MontoHorasSimples(1)
                                .Item("10").Gravado += MontoHorasSimples(0) - MontoHorasSimples(1)

                                ' Hours above 9 move to the triple concept.
                                HorasExtraActuales = mTIEMPoEXTRAx.HorasExtraActuales - Factor
                                ' A captured, nonzero hour count on concept 11 replaces the hours
                                ' left over above 9, once a run.
                                If HorasTriplesCapturadas <> 0 And .Item("11").Capturado = True Then
                                    HorasExtraActuales = HorasTriplesCapturadas
                                    HorasTriplesCapturadas = 0
                                End If

                                ' Triple hours carry no exemption: Exento stays 0 and the whole
                                ' amount is added to Gravado.
                                MontoHorasTriples = Me.SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtraActuales)
                                .Item("11").Cap1 += HorasExtraActuales
                                .Item("11").Total += MontoHorasTriples(0)
                                .Item("11").Exento = 0
                                .Item("11").Gravado += MontoHorasTriples(0)
                            Else
                                ' At 9 hours or fewer every hour is paid double.
                                HorasExtraActuales = mTIEMPoEXTRAx.HorasExtraActuales
                                MontoHorasSimples = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraActuales, 0, Dias, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += HorasExtraActuales
                                .Item("10").Total += MontoHorasSimples(0)
                                .Item("EX10").Total += MontoHorasSimples(1)
                                .Item("10").Exento += MontoHorasSimples(1)
                                .Item("10").Gravado += MontoHorasSimples(0) - MontoHorasSimples(1)

                                If HorasTriplesCapturadas <> 0 And .Item("11").Capturado = True Then  'si ya no son simples porque ya paso un dia, es toda la lista de dobles que le corresponden
                                    HorasExtraActuales = HorasTriplesCapturadas
                                    HorasTriplesCapturadas = 0

                                    ' Here the captured triple hours are paid even though no
                                    ' record exceeded 9 hours.
                                    MontoHorasTriples = Me.SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtraActuales)
                                    .Item("11").Cap1 += HorasExtraActuales
                                    .Item("11").Total += MontoHorasTriples(0)
                                    .Item("11").Exento = 0
                                    .Item("11").Gravado += MontoHorasTriples(0)
                                End If
                            End If


                            ' A captured holiday amount in Cap2 replaces the total on each record,
                            ' while the exempt part is still computed from the current holiday
                            ' days. Gravado is then the captured total minus the exempt amount
                            ' accumulated so far.
                            If .Item("17").Cap2 <> 0 Then
                                Dias = mTIEMPoEXTRAx.FestivoActual
                                ' MontoHorasSimples is set in both branches above, so indexing it
                                ' here always has an array to read from.
                                MontoFestivo = Me.SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoHorasSimples(1), nExentos, .Item("17").Exento_UMA)
                                .Item("17").Total = .Item("17").Cap2
                                .Item("EX17").Total += MontoFestivo(1)
                                .Item("17").Exento += MontoFestivo(1)
                                .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                            Else
                                Dias = mTIEMPoEXTRAx.FestivoActual
                                ' Without a captured amount, holiday days and amounts accumulate
                                ' per record.
                                MontoFestivo = Me.SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoHorasSimples(1), nExentos, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Dias
                                .Item("17").Total += MontoFestivo(0)
                                .Item("EX17").Total += MontoFestivo(1)
                                .Item("17").Exento += MontoFestivo(1)
                                .Item("17").Gravado += MontoFestivo(0) - MontoFestivo(1)
                            End If

                            ' Rest days are paid through "18" with the same split into total,
                            ' exempt and remainder.
                            Dias = mTIEMPoEXTRAx.DescansoActuales
                            MontoDescanso = Me.SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontoHorasSimples(1) + MontoFestivo(1), nExentos, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += Dias
                            .Item("18").Total += MontoDescanso(0)
                            .Item("EX18").Total += MontoDescanso(1)
                            .Item("18").Exento += MontoDescanso(1)
                            .Item("18").Gravado += MontoDescanso(0) - MontoDescanso(1)
                        Else
                            ' In a truncated week each helper is called twice: the first call's
                            ' exempt part becomes the MontoAnterior of the second. Only the second
                            ' call's results are accumulated, and only into Cap1, Total and the EX
                            ' concept, leaving Exento and Gravado of "10" as they were.
                            If mTIEMPoEXTRAx.HorasExtraAnteriores > Factor Then
                                HorasExtraActuales = Factor
                                MontoHorasSimples = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraActuales, 0, Dias, .Item("10").Exento_UMA)
                                MontoAnterior = MontoHorasSimples(0)
                                MontoAnteriorEx = MontoHorasSimples(1)
                                MontoActual = MontoHorasSimples(2)

                                MontoHorasSimples = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraActuales, MontoAnteriorEx, Dias, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += HorasExtraActuales
                                .Item("10").Total += MontoHorasSimples(0)
                                .Item("EX10").Total += MontoHorasSimples(1)

                                ' Previous-period hours above 9 go to the triple concept.
                                HorasExtraActuales = mTIEMPoEXTRAx.HorasExtraAnteriores - Factor


                                ' Only the total from the triple helper is accumulated into "11".
                                MontoHorasTriples = Me.SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtraActuales)
                                MontoAnterior = MontoHorasTriples(0)
                                MontoAnteriorEx = MontoHorasTriples(1)
                                MontoAnteriorEx = MontoHorasTriples(2)
                                .Item("11").Cap1 += HorasExtraActuales
                                .Item("11").Total += MontoHorasTriples(0)

                            Else
                                HorasExtraActuales = mTIEMPoEXTRAx.HorasExtraAnteriores
                                MontoHorasSimples = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraActuales, 0, Dias, .Item("10").Exento_UMA)
                                MontoAnterior = MontoHorasSimples(0)
                                MontoAnteriorEx = MontoHorasSimples(1)
                                MontoActual = MontoHorasSimples(2)

                                MontoHorasSimples = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraActuales, MontoAnteriorEx, Dias, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += HorasExtraActuales
                                .Item("10").Total += MontoHorasSimples(0)
                                .Item("EX10").Total += MontoHorasSimples(1)
                            End If

                            If .Item("17").Cap2 <> 0 Then
                                .Item("17").Total = .Item("17").Cap2
                                ' A four-element zero array stands in for the holiday result, so
                                ' the rest-day call below can read MontoFestivo(1) as 0.
                                MontoFestivo = New Double(3) {}
                            Else
                                ' Uses the previous-period holiday days.
                                Dias = mTIEMPoEXTRAx.FestivoAnteriores
                                MontoFestivo = Me.SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoHorasSimples(1), nExentos, .Item("17").Exento_UMA)
                                MontoAnterior = MontoFestivo(0)
                                MontoAnteriorEx = MontoFestivo(1)
                                MontoAnteriorEx = MontoFestivo(2)


                                MontoFestivo = Me.SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior, nExentos, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Dias
                                .Item("17").Total += MontoFestivo(0)
                                .Item("EX17").Total += MontoFestivo(1)
                            End If


                            ' Uses the previous-period rest days.
                            Dias = mTIEMPoEXTRAx.DescansoAnteriores
                            MontoDescanso = Me.SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontoHorasSimples(1) + MontoFestivo(1), nExentos, .Item("18").Exento_UMA)
                            MontoAnterior = MontoDescanso(0)
                            MontoAnteriorEx = MontoDescanso(1)
                            MontoAnteriorEx = MontoDescanso(2)

                            MontoDescanso = Me.SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior, nExentos, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += Dias
                            .Item("18").Total += MontoDescanso(0)
                            .Item("EX18").Total += MontoDescanso(1)
                        End If

                    Next

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " + ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Pays hours at triple rate, daily salary divided by 8 hours times 3; 2 hours at 400 gives
    ''' 300. Element (1) stays 0, so no part is exempt, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()

        ' Four elements, indexes 0 to 3, all starting at 0.
        Dim Monto(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Monto(0) = .SueldoDiario / 8 * 3 * Horas
                    Monto(2) = Monto(0)
                    Monto(2) = Monto(0)
                End If

                Return Monto
            End With
        Catch ex As Exception
            ' After the message the function ends without a Return, so it yields Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays hours at double rate, daily salary divided by 8 times 2, and returns total, exempt part
    ''' and remainder in elements 0 to 2.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, ExentoUMA As Boolean) As Double()

        Dim Monto(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' The cap is the daily UMA when ExentoUMA is set, else the daily minimum wage,
                    ' times 5 times nExentos; IIf evaluates both choices.
                    Dim Tope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    Monto(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A worker at or below the minimum wage has the whole amount exempt, with
                    ' nothing left in (2).
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Monto(1) = Monto(0)
                    Else
                        ' Otherwise half the amount is exempt up to the cap. With salary 1000,
                        ' minimum wage 200 and 9 hours, the amount is 2250 and half is 1125, above
                        ' the cap of 1000, so 1000 is exempt and 1250 remains.
                        If Monto(0) / 2 <= Tope Then
                            Monto(1) = Monto(0) / 2
                            Monto(2) = Monto(0) / 2
                        Else
                            Monto(1) = Tope
                            Monto(2) = Monto(0) - Tope
                        End If
                    End If

                End If

                Return Monto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as the double-hours helper, but the amount is per day: daily salary times 2 times
    ''' Dias. One day at 400 gives 800, with 400 exempt if under the cap.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()

        Dim dblMonto(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    ' nExentos comes from the caller here, unlike the holiday helper, which
                    ' computes its own.
                    Dim Tope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    dblMonto(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        dblMonto(1) = dblMonto(0)
                    Else
                        If dblMonto(0) / 2 <= Tope Then
                            dblMonto(1) = dblMonto(0) / 2
                            dblMonto(2) = dblMonto(0) / 2
                        Else
                            dblMonto(1) = Tope
                            dblMonto(2) = dblMonto(0) - Tope
                        End If
                    End If

                End If

                Return dblMonto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same per-day double pay as the rest helper, but the cap multiplier is recomputed from the
    ''' day count, so the caller's nExentos has no effect.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()

        Dim dblMonto(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim DiasXpagar As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds the days up to whole days: 1.5 gives 2 and 2 stays 2. The guard above
                    ' keeps Dias positive, so truncation with Fix acts like rounding down.
                    nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    ' For example 1.5 days with a minimum wage of 200 gives a cap of 200*5*2 =
                    ' 2000.
                    Dim Tope As Double = DiasXpagar * 5 * nExentos
                    dblMonto(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        dblMonto(1) = dblMonto(0)
                    Else
                        If dblMonto(0) / 2 <= Tope Then
                            dblMonto(1) = dblMonto(0) / 2
                            dblMonto(2) = dblMonto(0) / 2
                        Else
                            dblMonto(1) = Tope
                            dblMonto(2) = dblMonto(0) - Tope
                        End If
                    End If

                End If

                Return dblMonto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function

    '''*****************************</CONCEPTO>************************************************ 
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first nonzero of Cap1, Cap2, Cap3; with all zero the existing Total is kept
        ' and still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                ' The advance is summed into PGR1 like the other earnings and is fully taxable.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

End Class
End Namespace
