' Calculates payroll earnings by writing amounts into a shared concept collection keyed by short
' codes such as "01", "DVIG", "PGR1" and "EXEN". Most p_ functions set a concept's Total from
' captured values (Cap1 to Cap3) or from the worker's wages, then split it into Exento and
' Gravado. Some of them also add to the PGR1 running total. p_01 and p_02 share the day count in
' DVIG, so p_01 has to run first. p_10_HORAS_EXTRAS_ sums the overtime records and passes them to
' private helpers, which return arrays of amount, exempt and taxed parts that p_10 spreads over
' concepts 10, 11, 17, 18 and their EX entries. Errors go to a message box and are not rethrown,
' so the concepts keep whatever was written before the failure.
Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Sets the base salary in concept "01". When it is captured, Cap1 is a number of days at
    ''' SueldoDiario, or Cap2 is a fixed amount. When it is not captured, the first character of
    ''' gPARAMS02.Modo_Operacion decides: "A" pays the days already in DVIG, and "C" pays
    ''' SueldoMensual. With any other character, Total keeps its earlier value.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With xCPTOS
                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' DVIG is assigned here, not added to. Because p_02 later adds its days
                        ' with +=, calling p_02 before this function would lose its days.
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = xTRA.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    ' Only the first character of the mode string is tested, so "A" and "Axx"
                    ' behave the same.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = xTRA.SueldoDiario * .Item("DVIG").Total
                    ElseIf Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                        .Item("01").Total = xTRA.SueldoMensual
                    End If
                End If
                ' The exempt part is zero, so the whole Total is taxable. Example: SueldoDiario
                ' 300 and Cap1 15 give Total 4500 and Gravado 4500.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                ' PGR1 collects the totals of the earnings that call this, which here include
                ' salary, concepts 03 to 06, and the taxed parts of overtime.
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch ex As Exception
            ' After the message is shown, the function ends without a Return and so returns
            ' Nothing. Any concept fields already written stay changed.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the seventh day in concept "02" and adds the days it pays to DVIG. It leaves PGR1 as it
    ''' is.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02")
            If xCPTO.Capturado Then
                If xCPTO.Cap1 <> 0 Then
                    ' Captured days are added to DVIG here, unlike p_01, which assigns them.
                    mCONCEPTOS.Item("DVIG").Total += xCPTO.Cap1
                    xCPTO.Total = xCPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf xCPTO.Cap2 <> 0 Then
                    xCPTO.Total = xCPTO.Cap2
                ElseIf xCPTO.Cap3 <> 0 Then
                    xCPTO.Total = xCPTO.Cap3
                Else
                    xCPTO.Total = 0
                End If
            Else
                Dim xTotal As Object = mCONCEPTOS.Item("DVIG").Total
                ' The uncaptured days are DVIG times about one sixth. Example: DVIG 6 gives Cap1
                ' of about 1.0, and with SueldoDiario 300 the Total is about 300. DVIG then grows
                ' to about 7.
                xCPTO.Cap1 = xTotal * 0.16666666666666674
                xCPTO.Total = xCPTO.Cap1 * mTRABAJADOR.SueldoDiario
                mCONCEPTOS.Item("DVIG").Total += xCPTO.Cap1
            End If
            ' The same split as salary: the exempt part is zero, so Gravado equals Total.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays paternity leave in concept "02P". It does not touch DVIG or PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02P")
            If xCPTO.Capturado Then
                If xCPTO.Cap1 <> 0 Then
                    ' In the captured case, Cap1 is taken as an amount, not as days.
                    xCPTO.Total = xCPTO.Cap1
                Else
                    xCPTO.Total = 0
                End If
            Else
                xCPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                ' In the uncaptured case, DPXP holds the leave days. Example: 5 days at
                ' SueldoDiario 300 give 1500.
                xCPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            xCPTO.Exento = 0
            xCPTO.Gravado = xCPTO.Total - xCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Annual bonus in concept "03". Capturado is not checked, and the first non-zero of Cap1, Cap2
    ''' and Cap3 becomes Total. If all three are zero, Total keeps its earlier value, and that value
    ''' is still added to PGR1.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With xTRA
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 grows before Exento and Gravado are set. Since Exento is zero, the order
                ' does not change the result.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra rooms in concept "04". A captured, non-zero Cap1 is a count multiplied by the rate in
    ''' gPARAMS02.CuartosExtras. Example: 3 at a rate of 50 gives 150.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With xTRA
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                ' When Cap1 is zero or the concept is not captured, the Total left from before is
                ' still added to PGR1.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays pending days in concept "05". The days come either from a captured DPEND, or from a
    ''' hire or rehire that fell in the previous period and drew no pay then. DPEND holds the day
    ''' count and 05 holds the amount.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With xTRA
                ' DPEND is cleared first, so a case that matches neither branch leaves it at zero.
                ' The Total of 05 stays as it was in that case.
                .Item("DPEND").Total = 0
                ' A captured DPEND with Cap1 equal to zero pays nothing new. The else-branch then
                ' is not tried, because it only runs when DPEND is not captured.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And
                        (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso
                        (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' The pending days are the days from the last movement to the start of the
                    ' current period. Example: a movement on the 10th and a period starting on the
                    ' 16th give 6, which at SueldoDiario 300 pays 1800.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    ' A period start before the movement date would give a negative count, so it
                    ' is clamped to zero.
                    If .Item("DPEND").Total < 0 Then
                        .Item("DPEND").Total = 0
                    End If
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions in concept "06". It works like p_03: the first non-zero of Cap1 to Cap3 becomes
    ''' Total, and if all three are zero the earlier Total is kept.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With xTRA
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
    ''' <summary>
    ''' Pays overtime, holidays and rest days worked. It sums all records in mCONCEPTOSHrs and pays
    ''' the first 18 hours as double and any excess as triple. The exempt parts of doubles, holidays
    ''' and rest days share one ceiling, then go to the EX concepts and EXEN, and the taxed parts go
    ''' to PGR1. If mCONCEPTOSHrs is Nothing, nothing is changed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' An absent overtime collection skips the whole calculation, including the clearing of
        ' concepts 10, EX10, 11 and BIMS.
        If mCONCEPTOSHrs Is Nothing = False Then
            Try
                Dim xCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim DiasxPagarTotales As Double
                Dim DiasatrasoActual As Double
                Dim TiempoExtra As Integer
                Dim Res_Actuales As Double()
                Dim Res_Triples As Double()
                Dim Res_Anteriores As Double()
                Dim Res_Descanso As Double()
                Dim TmpHorasExtras As Double
                Dim tmptotalexento As Double
                Dim tmptotalgravado As Double
                With xCPTOS
                    'LIMPIANDO LOS CONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0

                    'GET TOTAL DATOS DE TIEMPO EXTRA
                    Dim TiempoExtraTotal As New CLS_TIEMPoEXTRA
                    Dim xTempoExtra As CLS_TIEMPoEXTRA
                    Dim PrimerRegistro As Boolean = True
                    ' Every field is summed across the records, except ClavePeriodo and Semana.
                    ' Those two are overwritten, so they end with the values of the last record.
                    For Each xTempoExtra In mCONCEPTOSHrs 'TIEMPO EXTRA DEL PERIODO TERMINADO O PRESENTE
                        With TiempoExtraTotal
                            .DescansoActuales += xTempoExtra.DescansoActuales
                            .DescansoAnteriores += xTempoExtra.DescansoAnteriores
                            .DescansoTotal += xTempoExtra.DescansoTotal

                            .FestivoActual += xTempoExtra.FestivoActual
                            .FestivoAnteriores += xTempoExtra.FestivoAnteriores
                            .FestivoTotal += xTempoExtra.FestivoTotal

                            .HorasExtraActuales += xTempoExtra.HorasExtraActuales
                            .HorasExtraAnteriores += xTempoExtra.HorasExtraAnteriores
                            .HorasExtraTotales += xTempoExtra.HorasExtraTotales
                            .ClavePeriodo = xTempoExtra.ClavePeriodo
                            ' Counts how often the week number changes from one record to the
                            ' next; the first record only sets the starting week. Records
                            ' for weeks 5, 5, 6 give 1. Only
                            ' whether the count is above zero is used below.
                            .Total += IIf(Not PrimerRegistro AndAlso .Semana <> xTempoExtra.Semana, 1, 0)
                            .Semana = xTempoExtra.Semana
                            PrimerRegistro = False
                        End With
                        xTempoExtra = Nothing
                    Next xTempoExtra

                    TmpHorasExtras = 0
                    ' 18 hours is where double pay ends and triple pay begins.
                    TiempoExtra = 18
                    ' Records that span more than one week give a multiplier of 2 instead of 1.
                    ' This multiplier is passed to the helpers as nExentos, so it doubles the
                    ' exempt ceiling.
                    DiasxPagarTotales = IIf(TiempoExtraTotal.Total > 0, 2, 1)
                    ' The week-change counter is cleared once it has been read, so it does not
                    ' stay in the summed record as if it were an amount.
                    TiempoExtraTotal.Total = 0

                    ' A full week uses the Actual fields. A truncated week takes the other branch
                    ' and uses the Anteriores fields.
                    If TiempoExtraTotal.IsSemanaTrunca = False Then
                        'ANALIZANDO HORAS EXTRAS DOBLES
                        If TiempoExtraTotal.HorasExtraActuales > TiempoExtra Then
                            DiasatrasoActual = TiempoExtra
                            Res_Actuales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DiasatrasoActual, 0, DiasxPagarTotales)
                            .Item("10").Cap1 += DiasatrasoActual
                            .Item("10").Total += Res_Actuales(0)
                            .Item("EX10").Total += Res_Actuales(1)
                            ' Index 2 is the taxed part, so only that reaches PGR1. Index 1, the
                            ' exempt part, goes to EX10 and to the Exento of 10.
                            .Item("PGR1").Total += Res_Actuales(2)
                            .Item("10").Exento += Res_Actuales(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            'HORAS EXTRAS TRIPLES
                            DiasatrasoActual = TiempoExtraTotal.HorasExtraActuales - TiempoExtra
                            ' A non-zero captured 11.Cap1 replaces the computed excess hours as
                            ' the triple-hour count.
                            If .Item("11").Cap1 <> 0 Then DiasatrasoActual = .Item("11").Cap1
                            Res_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, DiasatrasoActual)
                            .Item("11").Cap1 = DiasatrasoActual
                            .Item("11").Total += Res_Triples(0)
                            .Item("PGR1").Total += Res_Triples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else
                            DiasatrasoActual = TiempoExtraTotal.HorasExtraActuales
                            Res_Actuales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DiasatrasoActual, 0, DiasxPagarTotales)
                            .Item("10").Cap1 += DiasatrasoActual
                            .Item("10").Total += Res_Actuales(0)
                            .Item("EX10").Total += Res_Actuales(1)
                            .Item("PGR1").Total += Res_Actuales(2)
                            .Item("10").Exento += Res_Actuales(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' At 18 hours or fewer, triple hours are paid only when 11.Cap1 was
                            ' captured.
                            If .Item("11").Cap1 <> 0 Then
                                DiasatrasoActual = .Item("11").Cap1
                                Res_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, DiasatrasoActual)
                                .Item("11").Cap1 = DiasatrasoActual
                                .Item("11").Total += Res_Triples(0)
                                .Item("PGR1").Total += Res_Triples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If
                        'FESTIVOS
                        If .Item("17").Cap2 <> 0 Then
                            DiasatrasoActual = TiempoExtraTotal.FestivoActual
                            ' The exempt amount already given to double hours is passed as
                            ' MontoAnterior, so holidays only get what is left of the shared
                            ' ceiling.
                            Res_Anteriores = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, Res_Actuales(1), DiasxPagarTotales)
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += Res_Anteriores(1)
                            .Item("PGR1").Total += Res_Anteriores(2)
                            .Item("17").Exento += Res_Anteriores(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            DiasatrasoActual = TiempoExtraTotal.FestivoActual
                            Res_Anteriores = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, Res_Actuales(1), DiasxPagarTotales)
                            .Item("17").Cap1 += DiasatrasoActual
                            .Item("17").Total += Res_Anteriores(0)
                            .Item("EX17").Total += Res_Anteriores(1)
                            .Item("PGR1").Total += Res_Anteriores(2)
                            .Item("17").Exento += Res_Anteriores(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        'DESCANSOS
                        DiasatrasoActual = TiempoExtraTotal.DescansoActuales
                        ' Rest days receive the exempt amounts of doubles and holidays together as
                        ' MontoAnterior. Example: a ceiling of 1000 with 900 already used leaves
                        ' 100 exempt for rest days.
                        Res_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, Res_Actuales(1) + Res_Anteriores(1), DiasxPagarTotales)
                        .Item("18").Cap1 += DiasatrasoActual
                        .Item("18").Total += Res_Descanso(0)
                        .Item("EX18").Total += Res_Descanso(1)
                        .Item("PGR1").Total += Res_Descanso(2)
                        .Item("18").Exento += Res_Descanso(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Truncated week: the Anteriores hours are split at 18 as well. The
                        ' double-hour helper is called twice, and the exempt part of the first
                        ' call is passed as MontoAnterior to the second. The second call's results
                        ' are what get posted.
                        If TiempoExtraTotal.HorasExtraAnteriores > TiempoExtra Then
                            DiasatrasoActual = TiempoExtra
                            Res_Actuales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DiasatrasoActual, 0, DiasxPagarTotales)
                            TmpHorasExtras = Res_Actuales(0)
                            tmptotalexento = Res_Actuales(1)
                            tmptotalgravado = Res_Actuales(2)
                            ' Because of the 0-based first call, the posted exempt amount is
                            ' reduced by the exempt amount the first call computed for the same
                            ' hours.
                            Res_Actuales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DiasatrasoActual, tmptotalexento, DiasxPagarTotales)
                            .Item("10").Cap1 += DiasatrasoActual
                            .Item("10").Total += Res_Actuales(0)
                            .Item("EX10").Total += Res_Actuales(1)
                            .Item("PGR1").Total += Res_Actuales(2)

                            ' Hours beyond 18 are paid as triples here without the 11.Cap1
                            ' override used in the full-week branch.
                            DiasatrasoActual = TiempoExtraTotal.HorasExtraAnteriores - TiempoExtra
                            Res_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, DiasatrasoActual)
                            TmpHorasExtras = Res_Triples(0)
                            tmptotalexento = Res_Triples(1)
                            tmptotalgravado = Res_Triples(2)
                            .Item("11").Cap1 += DiasatrasoActual
                            .Item("11").Total += Res_Triples(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        Else
                            DiasatrasoActual = TiempoExtraTotal.HorasExtraAnteriores
                            Res_Actuales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DiasatrasoActual, 0, DiasxPagarTotales)
                            TmpHorasExtras = Res_Actuales(0)
                            tmptotalexento = Res_Actuales(1)
                            tmptotalgravado = Res_Actuales(2)
                            Res_Actuales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DiasatrasoActual, tmptotalexento, DiasxPagarTotales)
                            .Item("10").Cap1 += DiasatrasoActual
                            .Item("10").Total += Res_Actuales(0)
                            .Item("EX10").Total += Res_Actuales(1)
                            .Item("PGR1").Total += Res_Actuales(2)
                        End If
                        ' With a captured 17.Cap2, the helper result is kept only so that its
                        ' exempt part can feed the rest-day ceiling. EX17 and PGR1 are not changed
                        ' in this case.
                        If .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                            Res_Anteriores = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TiempoExtraTotal.FestivoAnteriores, Res_Actuales(1), DiasxPagarTotales)
                        Else
                            DiasatrasoActual = TiempoExtraTotal.FestivoAnteriores
                            Res_Anteriores = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, Res_Actuales(1), DiasxPagarTotales)
                            TmpHorasExtras = Res_Anteriores(0)
                            tmptotalexento = Res_Anteriores(1)
                            tmptotalgravado = Res_Anteriores(2)
                            ' In the second holiday call, MontoAnterior is the gross amount of the
                            ' first call, which is read from index 0.
                            Res_Anteriores = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, TmpHorasExtras, DiasxPagarTotales)
                            .Item("17").Cap1 += DiasatrasoActual
                            .Item("17").Total += Res_Anteriores(0)
                            .Item("EX17").Total += Res_Anteriores(1)
                            .Item("PGR1").Total += Res_Anteriores(2)
                        End If
                        DiasatrasoActual = TiempoExtraTotal.DescansoAnteriores
                        ' Rest days repeat the same pattern. The first call uses the combined
                        ' exempt amounts, and the second uses that first call's gross amount as
                        ' the prior amount.
                        Res_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, Res_Actuales(1) + Res_Anteriores(1), DiasxPagarTotales)
                        TmpHorasExtras = Res_Descanso(0)
                        tmptotalexento = Res_Descanso(1)
                        tmptotalgravado = Res_Descanso(2)
                        Res_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DiasatrasoActual, TmpHorasExtras, DiasxPagarTotales)
                        .Item("18").Cap1 += DiasatrasoActual
                        .Item("18").Total += Res_Descanso(0)
                        .Item("EX18").Total += Res_Descanso(1)
                        .Item("PGR1").Total += Res_Descanso(2)
                    End If

                    ' EXEN collects the three exempt totals for doubles, holidays and rest days
                    ' after both branches have written them.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function


    ''' <summary>
    ''' Triple-hour pay is one eighth of SueldoDiario times three per hour, and it is all taxable.
    ''' Example: SueldoDiario 400 and 4 hours give 400/8*3*4 = 600.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' The array has indexes 0 to 3. Only 0 (amount), 1 (exempt) and 2 (taxed) are used, so
        ' index 1 stays zero here.
        Dim xTMP(3) As Double
        Try
            Dim xTRA As CLS_TRABAJADORc = mTRABAJADOR
            ' Zero or negative hours return an array of zeros.
            If Horas > 0 Then
                xTMP(0) = xTRA.SueldoDiario / 8 * 3 * Horas
                xTMP(2) = xTMP(0)
                xTMP(2) = xTMP(0)
            End If
            Return xTMP
        Catch ex As Exception
            ' On an exception the function returns Nothing. The caller then fails when it indexes
            ' the result, and that error is caught in p_10's Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    '************************************************************
    '   HORAS EXTRAS DOBLE EXENTO TRIPLE
    '************************************************************
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal Horas As Double, _
        ByVal MontoAnterior As Double, _
        ByVal nExentos As Integer _
        ) As Double()
        ' Double-hour pay is one eighth of SueldoDiario times two per hour, split into exempt
        ' (index 1) and taxed (index 2). A wage at or below the minimum from GetSalarioMinimo_ is
        ' fully exempt. Otherwise half is exempt, up to the remaining ceiling.
        Dim xTMP(3) As Double
        Try
            Dim xTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPER As CLS_PERIODO = mPERIODO
            Dim salarioMinimo As Double
            Dim exentoAtope As Double
            If Horas > 0 Then
                salarioMinimo = GetSalarioMinimo_(xTRA, xPER)
                ' The exempt ceiling is five minimum wages times nExentos, less MontoAnterior and
                ' never below zero. A minimum of 200, nExentos of 2 and no prior amount give 2000.
                exentoAtope = Max(salarioMinimo * 5 * nExentos - MontoAnterior, 0)
                ' Example: SueldoDiario 400 and 18 hours give 400/8*2*18 = 1800.
                xTMP(0) = xTRA.SueldoDiario / 8 * 2 * Horas
                ' At or below the minimum wage the whole amount is exempt, and index 2 stays zero.
                If xTRA.SueldoDiario <= salarioMinimo Then
                    xTMP(1) = xTMP(0)
                ElseIf xTMP(0) / 2 <= exentoAtope Then
                    xTMP(1) = xTMP(0) / 2
                    xTMP(2) = xTMP(0) / 2
                Else
                    ' Example: with a prior amount of 200, the ceiling drops to 800. Half (900)
                    ' exceeds it, so 800 is exempt and 1000 taxed.
                    xTMP(1) = exentoAtope
                    xTMP(2) = xTMP(0) - exentoAtope
                End If
            End If
            Return xTMP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is two full daily wages per day, with the same minimum-wage and ceiling split
    ''' as double hours. Here nExentos is a Double, not an Integer.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal Dias As Double, _
                                ByVal MontoAnterior As Double, _
                                ByVal nExentos As Double) As Double()
        Dim xTMP(3) As Double
        Try
            Dim xTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPER As CLS_PERIODO = mPERIODO
            Dim salarioMinimo As Double
            Dim exentoAtope As Double
            If Dias > 0 Then
                salarioMinimo = GetSalarioMinimo_(xTRA, xPER)
                exentoAtope = Max(salarioMinimo * 5 * nExentos - MontoAnterior, 0)
                ' Example: SueldoDiario 300 and 1 day give 600. With a minimum of 200, nExentos 1
                ' and a prior amount of 900, the ceiling is 100, so 100 is exempt and 500 taxed.
                xTMP(0) = xTRA.SueldoDiario * 2 * Dias
                If xTRA.SueldoDiario <= salarioMinimo Then
                    xTMP(1) = xTMP(0) 'EXEN
                ElseIf xTMP(0) / 2 <= exentoAtope Then
                    xTMP(1) = xTMP(0) / 2
                    xTMP(2) = xTMP(0) / 2
                Else
                    xTMP(1) = exentoAtope
                    xTMP(2) = xTMP(0) - exentoAtope
                End If
            End If
            Return xTMP
        Catch ex As Exception
            ' After the message is shown, the function returns Nothing, like the other helpers,
            ' and the caller's indexing then fails inside its own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
