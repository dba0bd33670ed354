' Computes one worker's payroll by writing Total, Exento and Gravado into concepts of a shared
' collection keyed by codes such as "01", "PGR1" or "EXEN". ProcesarCalculoNomina runs the steps
' in this order: day counts, earnings, the taxable and exempt totals, tax, IMSS and balance
' deductions, net pay, and employer provisions. Later steps read totals written by earlier ones,
' so the call order in the Procesar methods must be kept. When Capturado is set, most methods let
' the first nonzero of Cap1, Cap2 and Cap3 replace the computed value. Each method catches its own
' errors in a message box, and the run continues with whatever that step had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
''' <summary>
''' The class holds no fields, so every method works only on its arguments and on shared values such
''' as gPARAMS02, dbTIPOSINTEGRACION, dbPORCIMSS, gdtFESTIVOS and gdtDESCUENTOsINFONAVIT. The p_, d_
''' and c_ methods are Functions with no return type and no Return statement, so each one yields
''' Nothing. Their effect is the concepts they change. Public Overridable members let a subclass
''' replace a single step while the Procesar methods keep the order fixed.
''' </summary>
Public Class CLS_HYATTrm
    Implements I_FORMULARIO

    Public Sub New()

    End Sub
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Pays the salary concept "01", and when days are captured it also overrides the worked-day
    ''' count. With Capturado set, a nonzero Cap1 is a number of days paid at SueldoDiario, while
    ''' Cap2 is taken as a ready amount. Without capture the days come from DVIG, so
    ''' c_DVIG_DIAS_TRABAJADOR_ and the absence and disability steps must run first. The whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO
                    'DIAS CON SUELDO
                    With mCONCEPTOS
                        If .Item("01").Capturado Then

                            If .Item("01").Cap1 <> 0 Then
                                ' The captured days are written into DVIG, so every later reader
                                ' of DVIG uses the captured count instead of the computed one.
                                ' These readers include the monthly tax projection, d_52_IMSS_,
                                ' the union dues and the provisions.
                                .Item("DVIG").Total = .Item("01").Cap1
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            ' Cap2 is an amount, not a number of days, so DVIG keeps its computed
                            ' value in this branch.
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' Cap1 mirrors the computed day count, so the days are stored next to
                            ' the amount they produced.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' A salary movement inside the period splits the pay. DiasMovimiento
                            ' days are paid at the new SueldoDiario and the remaining DVIG days at
                            ' SalarioAnterior. Example: DVIG 15, DiasMovimiento 5, SueldoDiario
                            ' 300 and SalarioAnterior 250 give 5 × 300 + 10 × 250 = 4000.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                Dim impNormal As Double
                                Dim impAnterior As Double
                                impNormal = (mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento)
                                impAnterior = (mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento))
                                .Item("01").Total = impNormal + impAnterior
                            Else
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("DVIG").Total)
                            End If
                        End If
                        ' Salary has no exempt part, so Gravado equals Total.
                        ' c_PGR1_PERCEPCION_GRAVADA_ later sums these Gravado values by
                        ' Reglamento.
                        .Item("01").Exento = 0.0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' PGR1 is only a running total at this point. In ProcesarCalculoNomina it
                        ' is replaced later by c_PGR1_PERCEPCION_GRAVADA_, so this addition
                        ' matters only to code that reads PGR1 before that step.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is the rule shared by several amount concepts. Only when Capturado is set does the
    ''' first nonzero of Cap1, Cap2 and Cap3 become Total, and all three at zero give 0. Without
    ''' capture, Total keeps the value it arrived with. Nothing is exempt, and nothing is added to
    ''' PGR1 here. The amount reaches the taxable totals only through c_PGR1_PERCEPCION_GRAVADA_,
    ''' according to the concept's Reglamento.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("03")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept "04" only in PTU periods; outside them Total is forced to 0 and nothing
    ''' else changes. A capture supplies the amount directly. Otherwise "31".Cap1 is scaled by a
    ''' fixed factor, capped at 10, stored as the DVIG day count and paid at SueldoDiario. Example:
    ''' Cap1 200 gives about 5.48 days, and at SueldoDiario 300 a Total of about 1643.84. A Cap1 of
    ''' 500 gives about 13.7, which the cap reduces to 10 days.
    ''' </summary>
    Public Function p_04_CLAUSULA_26_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("04")
                .Total = 0
                If mPERIODO.IsPtu Then

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If mPERIODO.IsPtu Then
                            Dim vFactor As Double = 0.0273972602739726
                            If mCONCEPTOS.Item("31").Cap1 <> 0 Then
                                .Cap1 = mCONCEPTOS.Item("31").Cap1
                                ' IIf evaluates both of its branches and keeps the smaller of the
                                ' scaled value and 10.
                                vFactor = IIf(vFactor * .Cap1 > 10, 10, vFactor * .Cap1)
                                ' DVIG is overwritten with the scaled figure, so later steps in
                                ' the same run that read DVIG see these days instead of the worked
                                ' days.
                                mCONCEPTOS.Item("DVIG").Total = vFactor
                                .Total = vFactor * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                    ' This line assigns rather than adds, so PGR1 holds only this concept's
                    ' amount. ProcesarCalculoPTU does not rebuild PGR1 afterwards.
                    mCONCEPTOS.Item("PGR1").Total = .Total
                    .Exento = 0.0
                    .Gravado = .Total - .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CLAUSULA_26_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same capture rule as the other amount concepts, but Total starts at 0. Without
    ''' capture the result is therefore 0 rather than the incoming value. The amount is fully
    ''' taxable and is added to the running PGR1.
    ''' </summary>
    Public Function p_04A_CLAUSULA_26_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("04A")
                .Total = 0
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                mCONCEPTOS.Item("PGR1").Total += .Total
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_CLAUSULA_26_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays days left pending from the previous period into "05" and records them in DPEND. A
    ''' captured DPEND with a nonzero Cap1 supplies the days; a capture with Cap1 of 0 writes
    ''' nothing. Without capture, days are derived only in one case: the worker had no pay in the
    ''' previous period and has a last movement of type "A" or "R" dated inside it. In every other
    ''' case "05" keeps its incoming Total, which is still added to PGR1 below.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days from the movement date up
                            ' to the current period start. Example: the previous period ends on
                            ' day 15, the movement is on day 10 and the current period starts on
                            ' day 16. That gives 6 days, which pay 1800 at SueldoDiario 300. DPEND
                            ' also feeds the paid-day sums used by tax, IMSS, credit discounts and
                            ' provisions.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the captured-only concepts, any nonzero Cap1, Cap2 or Cap3 sets Total, whether or not
    ''' Capturado is set. With all three at zero, Total stays as it arrived. The amount is fully
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_06_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0.0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rule as p_06_UNIFORMES_. The first nonzero capture field wins regardless of
    ''' Capturado; otherwise the incoming Total is kept. The result is added to PGR1 with no exempt
    ''' part.
    ''' </summary>
    Public Function p_07_PREST_ACUERDO_ART5_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("07").Cap1 <> 0 Then
                    .Item("07").Total = .Item("07").Cap1
                ElseIf .Item("07").Cap2 <> 0 Then
                    .Item("07").Total = .Item("07").Cap2
                ElseIf .Item("07").Cap3 <> 0 Then
                    .Item("07").Total = .Item("07").Cap3
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_PREST_ACUERDO_ART5_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime, holiday work and rest days worked from the time records in mCONCEPTOSHrs; a
    ''' Nothing collection skips everything. First the records are merged into one entry per week.
    ''' Then each week that is not truncated is priced: the first 9 overtime hours as doubles into
    ''' "10", any excess as triples into "11", holidays into "17" and rest days into "18". Exempt
    ''' parts go to EX10, EX17 and EX18 and then into EXEN, and taxable parts are added to PGR1.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    ' Only the "10", "EX10" and "11" totals are reset. "17", "18", "EX17", "EX18"
                    ' and every Cap1 count are added onto the values they arrived with.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim mHorasExtraColl As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mHorasExtra As CLS_TIEMPoEXTRA
                    Dim mHorasExtraAux As CLS_TIEMPoEXTRA
                    Dim lSemana As Integer = 0
                    ' Grouping compares each record only with the one before it, so the records
                    ' must come ordered by Semana. A week that appears again after a different
                    ' week starts a new entry with the same key instead of merging.
                    For Each mHorasExtraAux In mCONCEPTOSHrs
                        If mHorasExtraAux.Semana <> lSemana Then
                            mHorasExtra = New CLS_TIEMPoEXTRA
                            mHorasExtra.ClaveConcepto = mHorasExtraAux.Semana.ToString
                        Else
                            ' When the record belongs to the same week as the previous one, the
                            ' entry already added for that week is fetched by its week key and the
                            ' sums continue on it.
                            mHorasExtra = mHorasExtraColl.Item(mHorasExtraAux.Semana.ToString)
                        End If
                        mHorasExtra.DescansoActuales += mHorasExtraAux.DescansoActuales
                        mHorasExtra.DescansoAnteriores += mHorasExtraAux.DescansoAnteriores
                        mHorasExtra.DescansoTotal += mHorasExtraAux.DescansoTotal
                        mHorasExtra.FestivoActual += mHorasExtraAux.FestivoActual
                        mHorasExtra.FestivoAnteriores += mHorasExtraAux.FestivoAnteriores
                        mHorasExtra.FestivoTotal += mHorasExtraAux.FestivoTotal
                        mHorasExtra.HorasExtraActuales += mHorasExtraAux.HorasExtraActuales
                        mHorasExtra.HorasExtraAnteriores += mHorasExtraAux.HorasExtraAnteriores
                        mHorasExtra.HorasExtraTotales += mHorasExtraAux.HorasExtraTotales
                        ' A single truncated record marks the whole week as truncated, and that
                        ' later excludes the week from pricing.
                        mHorasExtra.IsSemanaTrunca = mHorasExtra.IsSemanaTrunca Or mHorasExtraAux.IsSemanaTrunca
                        mHorasExtra.ClavePeriodo = mHorasExtraAux.ClavePeriodo
                        mHorasExtra.Semana = mHorasExtraAux.Semana
                        ' A new week's entry is added only after its first record's values have
                        ' been summed into it.
                        If mHorasExtraAux.Semana <> lSemana Then mHorasExtraColl.Add(mHorasExtra)
                        lSemana = mHorasExtraAux.Semana
                    Next

                    Dim lArrD() As Double
                    Dim lArrD_EX() As Double
                    Dim lArrD_17() As Double
                    Dim lArrD_18() As Double
                    Dim Descanso As Double

                    For Each mHorasExtraAux In mHorasExtraColl
                        Descanso = 1
                        ' Splits the week's current overtime hours at 9: up to 9 hours are doubles
                        ' and the rest are triples. Example: 12 hours give 9 doubles and 3
                        ' triples, and 7 hours give 7 and 0. Only HorasExtraActuales is split; the
                        ' Anteriores and Totales sums are accumulated but not priced here.
                        mHorasExtraAux.HorasExtraDobles += IIf(mHorasExtraAux.HorasExtraActuales >= 9, 9, mHorasExtraAux.HorasExtraActuales)
                        mHorasExtraAux.HorasExtraTriples += IIf(mHorasExtraAux.HorasExtraActuales >= 9, (mHorasExtraAux.HorasExtraActuales - 9), 0)
                        ' Truncated weeks are skipped entirely, so none of their hours, holidays
                        ' or rest days are paid by this method.
                        If Not mHorasExtraAux.IsSemanaTrunca Then

                            ' A Descanso of 1 sets the helper's exempt ceiling to 5 minimum
                            ' salaries. In the returned array, index 0 is the amount, 1 the exempt
                            ' part and 2 the taxable part.
                            lArrD = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtraAux.HorasExtraDobles, 0, CInt(Descanso))
                            .Item("10").Cap1 += mHorasExtraAux.HorasExtraDobles
                            .Item("10").Total += lArrD(0)
                            .Item("EX10").Total += lArrD(1)
                            .Item("PGR1").Total += lArrD(2)
                            .Item("10").Exento += lArrD(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Triples have no exempt part. Only indexes 0 and 2 of the helper's
                            ' array are used, and "11".Exento is set back to 0 each week.
                            lArrD_EX = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasExtraAux.HorasExtraTriples)
                            .Item("11").Cap1 += mHorasExtraAux.HorasExtraTriples
                            .Item("11").Total += lArrD_EX(0)
                            .Item("PGR1").Total += lArrD_EX(2)
                            .Item("11").Exento = 0.0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' The holiday and rest-day helpers use the same exempt ceiling as
                            ' doubles but receive days instead of hours. MontoAnterior is passed
                            ' as 0, so each week starts with the full ceiling.
                            lArrD_17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasExtraAux.FestivoActual, 0, Descanso)
                            .Item("17").Cap1 += mHorasExtraAux.FestivoActual
                            .Item("17").Total += lArrD_17(0)
                            .Item("EX17").Total += lArrD_17(1)
                            .Item("PGR1").Total += lArrD_17(2)
                            .Item("17").Exento += lArrD_17(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            lArrD_18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasExtraAux.DescansoActuales, 0, Descanso)
                            .Item("18").Cap1 += mHorasExtraAux.DescansoActuales
                            .Item("18").Total += lArrD_18(0)
                            .Item("EX18").Total += lArrD_18(1)
                            .Item("PGR1").Total += lArrD_18(2)
                            .Item("18").Exento += lArrD_18(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If


                    Next
                    ' EXEN is only a running total here. In ProcesarCalculoNomina,
                    ' c_EXEN_EXENTOS_NOMINA_ later replaces it with the sum of every concept's
                    ' Exento.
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
    ''' Returns a four-slot array (indexes 0 to 3) with the triple-time amount in slot 0 and the
    ''' same value as taxable in slot 2; slot 1 stays 0. The amount is SueldoDiario / 8 × 3 × Horas,
    ''' so a SueldoDiario of 400 and 3 hours give 450. Zero or negative hours return all zeros. On
    ''' an exception the message is shown and the function returns Nothing, so the caller's indexing
    ''' fails into the caller's own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim D(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    '0-IMPORTE = SueldoDiario /8*3*Horas
                    D(0) = (.SueldoDiario / 8 * 3 * Horas)
                    D(2) = D(0)
                    D(2) = D(0)
                End If
            End With
            Return D
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double-time hours and splits them into exempt and taxable parts, in slots 1 and 2 of
    ''' a four-slot array with the amount in slot 0. Workers earning at most the minimum salary get
    ''' the whole amount exempt. Otherwise half the amount is exempt, up to minimum × 5 × nExentos.
    ''' Example: minimum 200 and SueldoDiario 400 for 9 hours give 900; half is 450, within the 1000
    ''' ceiling. At SueldoDiario 2000 the amount is 4500, so 1000 is exempt and 3500 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim D(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim SMGDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim TopeExento As Double = SMGDF * 5 * nExentos
                        D(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' At or below the minimum salary, slot 2 stays 0, so the whole amount is
                        ' exempt and nothing is taxable.
                        If mTRABAJADOR.SueldoDiario <= SMGDF Then
                            D(1) = D(0)
                        ElseIf (D(0) / 2) <= TopeExento Then
                            D(1) = (D(0) / 2)
                            D(2) = (D(0) / 2)
                        Else
                            D(1) = TopeExento
                            D(2) = D(0) - TopeExento
                        End If
                    End If
                End With
            End With
            Return D
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days worked at double the daily salary, SueldoDiario × 2 × Dias. The exempt rule
    ''' is the same as for double hours, except that MontoAnterior counts exempt amounts already
    ''' used against the ceiling. Example: minimum 200 and nExentos 1 give a ceiling of 1000, and 1
    ''' day at 400 gives 800, so 400 is exempt and 400 taxable. With MontoAnterior 700, 400 + 700
    ''' exceeds 1000, so 300 is exempt and 500 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim D(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        Dim SMGDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim TopeExento As Double = SMGDF * 5 * nExentos
                        D(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SMGDF Then
                            D(1) = D(0)
                        ElseIf (D(0) / 2) + MontoAnterior <= TopeExento Then
                            D(1) = (D(0) / 2)
                            D(2) = (D(0) / 2)
                        Else
                            D(1) = TopeExento - MontoAnterior
                            D(2) = D(0) - TopeExento + MontoAnterior
                        End If
                    End If
                End With
            End With
            Return D
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices holiday work like SUB_DESCANSO_, but the daily rate can switch to SalarioAnterior.
    ''' This happens when the worker has a salary movement in the period and the first holiday found
    ''' in the cut-off range falls on or before FechaModificacion. The exempt test still compares
    ''' the current SueldoDiario with the minimum, whichever rate priced the days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim D(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        Dim SMGDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim TopeExento As Double = SMGDF * 5 * nExentos
                        Dim arr As DataRow()
                        Dim lFiltro As String
                        Dim valor As Double = mTRABAJADOR.SueldoDiario
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            If Not gdtFESTIVOS Is Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                                ' The filter covers a cut-off range that crosses a month boundary.
                                ' For a cut from the 25th of one month to the 7th of the next, it
                                ' reads (mes = first month AND dia >= 25) OR (mes = next month AND
                                ' dia <= 7). Only arr(0), the first matching row, is checked.
                                lFiltro = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") OR (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                                arr = gdtFESTIVOS.Select(lFiltro)
                                If arr.Length > 0 Then
                                    ' The holiday date is rebuilt as day/month/year text using the
                                    ' year of FechaCorteInicial. CDate parses that text under the
                                    ' current culture, so the result depends on the culture's date
                                    ' order.
                                    If CDate(arr(0)("dia").ToString & "/" & arr(0)("mes").ToString & "/" & CStr(mPERIODO.FechaCorteInicial.Year)) <= (mTRABAJADOR.FechaModificacion) Then
                                        valor = mTRABAJADOR.SalarioAnterior
                                    End If
                                End If
                            End If
                        End If

                        D(0) = valor * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SMGDF Then
                            D(1) = D(0)
                        ElseIf (D(0) / 2) + MontoAnterior <= TopeExento Then
                            D(1) = (D(0) / 2)
                            D(2) = (D(0) / 2)
                        Else
                            D(1) = TopeExento - MontoAnterior
                            D(2) = D(0) - TopeExento + MontoAnterior
                        End If
                    End If
                End With
            End With
            Return D
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Advance on salary "12" follows the captured-only rule of p_03_COMISIONES_. It is fully
    ''' taxable and is not added to PGR1 here.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("12")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonuses "13" follow the captured-only rule. Without capture the incoming Total is kept, and
    ''' the whole amount becomes Gravado.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("13")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retroactive pay "14" follows the captured-only rule. It is fully taxable and reaches PGR1
    ''' only through c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("14")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays double shifts at twice the daily salary per shift counted in Cap1: Cap1 2 at
    ''' SueldoDiario 300 gives 2 × 600 = 1200. Capturado matters only when Cap1 is 0, where it
    ''' forces Total to 0; without capture the same product is used, which is also 0. Only Cap1 is
    ''' consulted, and the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0.0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compensation "16" follows the captured-only rule. All three capture fields at zero give 0,
    ''' and no exempt part is recorded.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("16")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium into "19" and its exempt part into EX19. It acts when Cap1 or
    ''' Cap2 is nonzero or Capturado is set; Cap2 takes priority and skips the exclusion checks.
    ''' Total is the Sunday count × SueldoDiario × PrimaDominical. Up to one UMA_Diario or one
    ''' SalarioMinimoDf per Sunday is exempt, chosen by Exento_UMA. PGR1 and EXEN are not touched
    ''' here; both come later from Gravado and Exento.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            'CALCULO POR DIA DESCANSO TRABAJADO CORRECTO
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExeDom As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: 2 Sundays at SueldoDiario 800 with PrimaDominical 0.25 give
                            ' 400. With an exempt base of 100, the ceiling is 200, so 200 is
                            ' exempt and 200 taxable. At SueldoDiario 400 the total of 200 equals
                            ' the ceiling and is fully exempt.
                            If .Item("19").Total > (ExeDom * .Item("19").Cap2) Then
                                .Item("EX19").Total = (ExeDom * .Item("19").Cap2)
                                .Item("19").Exento = (ExeDom * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are comma-delimited and matched as ",key,", so
                            ' each list must begin and end with a comma for its first and last
                            ' keys to match. A match, or a Sunday rest day, clears Capturado and
                            ' leaves the function with "19" as it arrived.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExeDom As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (ExeDom * .Item("19").Cap1) Then
                                .Item("EX19").Total = (ExeDom * .Item("19").Cap1)
                                .Item("19").Exento = (ExeDom * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If


                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Pays vacation days at SueldoDiario. The first nonzero of Cap1, Cap2 and Cap3 is taken as
    ''' days regardless of Capturado; otherwise the DIAS count is used, e.g. DIAS 6 at 300 gives
    ''' 1800. Only Cap1 is copied into DIAS.Cap1; DIAS.Total does not change, so the tax and IMSS
    ''' day sums keep the computed DIAS. With no days at all, Total keeps its incoming value. The
    ''' amount is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DIAS").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0.0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Chooses the vacation-premium rule by TipoPrimaVacacional: "P" selects the proportional
    ''' method and "A" the anniversary method. Any other value leaves "21" and EX21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case gPARAMS02.TipoPrimaVacacional
                Case "P"
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Case "A"
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End Select
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation premium from this period's vacation pay, with a yearly exempt ceiling
    ''' of 15 minimum salaries. Seniority is DateDiff in years from the hire date to the day before
    ''' the period starts, plus 1. DateDiff counts calendar-year boundaries, so a December hire and
    ''' a period starting the next January already give 2. The worker type and seniority select the
    ''' premium percentage in dbTIPOSINTEGRACION; with no matching row the percentage stays 0.
    ''' </summary>
    Public Overridable Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim PorcentajePrima As Integer = 0
                        ' A FechaIngreso equal to Nothing, the default date, falls back to
                        ' FechaAlta.
                        Dim fechaAlta As DateTime = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        Dim lAntiguedad As Integer = DateDiff(DateInterval.Year, fechaAlta, mPERIODO.FechaInicial.AddDays(-1)) + 1
                        Dim rows As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
                        If rows.Length > 0 Then
                            Dim diasVacaciones As Integer = CInt(rows(0)("dias_vacaciones"))
                            PorcentajePrima = CInt(rows(0)("porcentaje_prima"))
                        End If


                        Dim SalarioMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        With mCONCEPTOS
                            ' Captured: Cap1 is days priced at SueldoDiario × percentage, Cap2 is
                            ' an amount, and Cap3 is a percentage of vacation pay. Not captured:
                            ' the table percentage of "20" plus "20A", so p_20_VACACIONES_ must
                            ' run first. Example: vacation pay 1800 at 25 percent gives 450.
                            If .Item("21").Capturado = True Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * PorcentajePrima / 100
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * PorcentajePrima / 100
                            End If

                            ' With annual accumulations, the yearly ceiling is reduced by the EX21
                            ' already exempted this year, except in the year's first period, and
                            ' it never goes below 0. Example: ceiling 3000, 2800 already exempt,
                            ' premium 450: 200 exempt and 250 taxable, added to PGR1. A remaining
                            ' amount exactly equal to the premium falls into the second branch,
                            ' which still exempts all of it.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim lConceptoEX21 = mCONCEPTOSANUALES.Item("EX21")
                                Dim MontoASumar As Double
                                If mPERIODO.IsAnioInicio Then
                                    MontoASumar = SalarioMin
                                Else
                                    MontoASumar = SalarioMin - lConceptoEX21.AcumuladoAnual
                                End If

                                If MontoASumar < 0 Then MontoASumar = 0

                                If MontoASumar > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = MontoASumar
                                    .Item("PGR1").Total += (.Item("21").Total - MontoASumar)
                                    .Item("21").Exento = MontoASumar
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                ' Without annual data, the full ceiling applies to this payment
                                ' alone.
                                If .Item("21").Total > SalarioMin Then
                                    .Item("EX21").Total = SalarioMin
                                    .Item("PGR1").Total += (.Item("21").Total - SalarioMin)
                                    .Item("21").Exento = SalarioMin
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If


                            ' EX21 is added to EXEN only as a running total;
                            ' c_EXEN_EXENTOS_NOMINA_ later rebuilds EXEN from the Exento values.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium once a year, in the period whose dates contain the hire
    ''' anniversary in the period start's year, and only for workers hired before the period starts.
    ''' Seniority is whole 365-day years from hire to two months before the period start, plus 1:
    ''' 1826 days give 5.003, truncated to 5, so seniority is 6. The premium is table days ×
    ''' SueldoDiario × percentage, with the same yearly exempt ceiling as the proportional method.
    ''' Outside that period, "21" is untouched but EX21 is still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim diasVacaciones As Integer = 0
                            Dim PorcentajePrima As Integer = 0
                            Dim SalarioMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim fechaAlta As DateTime = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' The anniversary is built with the year of the period start date.
                            ' CDate parses it day-first in the current culture, and a
                            ' hire date of 29 February cannot be built in a non-leap year, so the
                            ' conversion throws.
                            If fechaAlta < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= CDate(fechaAlta.Day.ToString() & "/" & fechaAlta.Month.ToString() & "/" & mPERIODO.FechaInicial.Year) And
                        mPERIODO.FechaFinal >= CDate(fechaAlta.Day.ToString() & "/" & fechaAlta.Month.ToString() & "/" & mPERIODO.FechaInicial.Year) Then
                                Dim lAntiguedad As Double = DateDiff(DateInterval.Day, fechaAlta, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                lAntiguedad = Decimal.Truncate(lAntiguedad)
                                lAntiguedad += 1
                                Dim rows As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
                                If rows.Length > 0 Then
                                    diasVacaciones = CInt(rows(0)("dias_vacaciones"))
                                    PorcentajePrima = CInt(rows(0)("porcentaje_prima"))
                                End If

                                .Item("21").Total = diasVacaciones * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)


                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Dim lConceptoEX21 = mCONCEPTOSANUALES.Item("EX21")
                                    Dim MontoASumar As Double
                                    If mPERIODO.IsAnioInicio Then
                                        MontoASumar = SalarioMin
                                    Else
                                        MontoASumar = SalarioMin - lConceptoEX21.AcumuladoAnual
                                    End If

                                    If MontoASumar < 0 Then MontoASumar = 0

                                    If MontoASumar > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = MontoASumar
                                        .Item("PGR1").Total += (.Item("21").Total - MontoASumar)
                                        .Item("21").Exento = MontoASumar
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    If .Item("21").Total > SalarioMin Then
                                        .Item("EX21").Total = SalarioMin
                                        .Item("PGR1").Total += (.Item("21").Total - SalarioMin)
                                        .Item("21").Exento = SalarioMin
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If


                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Production bonus "22" follows the captured-only rule. Without capture the incoming Total is
    ''' kept, and all of it is taxable.
    ''' </summary>
    Public Function p_22_PREMIO_PRODUCCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("22")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIO_PRODUCCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rent aid "27" follows the captured-only rule, with no exempt part.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("27")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other earnings "29" follow the captured-only rule. All three capture fields at zero give 0.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("29")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the year-end bonus "30" as Cap1 days × SueldoDiario, whether or not Capturado is set; a
    ''' capture with Cap1 of 0 gives 0. The exempt part is 30 minimum salaries less the EX30 already
    ''' exempted this year, floored at 0. The taxable excess goes to PGR2, not PGR1. mANUALES must
    ''' not be Nothing. Example: 15 days at 400 give 6000; the ceiling of 6000 less 1000 used leaves
    ''' 5000 exempt and adds 1000 to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                Dim ExentoPago As Double = 0
                ExentoPago = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                ExentoPago -= mANUALES.Item("EX30").AcumuladoAnual
                ExentoPago = IIf(ExentoPago < 0, 0, ExentoPago)


                If .Item("30").Total > ExentoPago Then
                    .Item("EX30").Total = ExentoPago
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = ExentoPago
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles PTU payment "31". A capture sets Total from the first nonzero field; otherwise Total
    ''' keeps its incoming value. Up to 15 minimum salaries are exempt, the excess goes to PGR1, and
    ''' EX31 is added to EXEN. Example: a minimum of 200 gives a ceiling of 3000, so a payment of
    ''' 5000 leaves 3000 exempt and 2000 taxable.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf mCONCEPTOS.Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            End If
                        End If
                        Dim SMGDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If mCONCEPTOS.Item("31").Total > SMGDF Then
                            .Item("EX31").Total = SMGDF
                            .Item("PGR1").Total += (.Item("31").Total - .Item("EX31").Total)
                            mCONCEPTOS.Item("31").Exento = SMGDF
                            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR1").Total += 0
                            mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                        End If
                        .Item("EXEN").Total += .Item("EX31").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes attendance bonus "41", starting from 0. Without capture it is paid only when
    ''' SueldoIntegrado is at least twice SalarioMinimoDf. Types starting with "S" get
    ''' PremioAsistenciaSc and the others get PremioAsistenciaCc; a parameter of 0 or less falls
    ''' back to 3 × SalarioMinimoDf. Example: minimum 200, integrated salary 450, type "SA" and an
    ''' Sc parameter of 0 give 600. The bonus is fully taxable. d_54_COMEDOR_ copies this total, so
    ''' this method must run first.
    ''' </summary>
    Public Overridable Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("41")
                mCONCEPTOS.Item("41").Total = 0
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim SMG As Double = gPARAMS02.SalarioMinimoDf

                    If mTRABAJADOR.SueldoIntegrado >= SMG * 2 Then
                        If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "S" Then

                            If gPARAMS02.PremioAsistenciaSc > 0 Then

                                mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            Else
                                mCONCEPTOS.Item("41").Total = SMG * 3
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaCc > 0 Then
                                mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            Else
                                mCONCEPTOS.Item("41").Total = SMG * 3
                            End If
                        End If
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes grocery vouchers "45". A capture takes the first nonzero field, and all zero keeps
    ''' the incoming Total. Without capture the amount is a parameter chosen by the first letter of
    ''' TipoTrabajador. The whole amount is exempt and is recorded under EX49.
    ''' c_49_PREVISION_SOCIAL_ also assigns EX49, so whichever runs later decides it.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("45").Capturado Then
                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                    mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("45").Cap1
                ElseIf mCONCEPTOS.Item("45").Cap2 <> 0 Then
                    mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("45").Cap2
                ElseIf mCONCEPTOS.Item("45").Cap3 <> 0 Then
                    mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("45").Cap3
                End If
            Else
                If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "S" Then
                    mCONCEPTOS.Item("45").Total = gPARAMS02.ValesDespensaSc
                Else
                    mCONCEPTOS.Item("45").Total = gPARAMS02.ValesDespensaCc
                End If
            End If
            mCONCEPTOS.Item("EX49").Total = mCONCEPTOS.Item("45").Total
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
            mCONCEPTOS.Item("45").Exento = mCONCEPTOS.Item("45").Total
            mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_48_COMPENSACION_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("48")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_COMPENSACION_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes net-salary adjustment "50". The first nonzero capture field wins regardless of
    ''' Capturado; otherwise the incoming Total is kept. The amount is fully taxable and is added to
    ''' PGR1. c_01A_DIVISAS_EXTRANJERAS_ can set this concept's Cap1 and Capturado.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DEDUCCIONES"
    ''' <summary>
    ''' Computes tax with a named table and is used when Tabla_Ispt is not "99". PGR1 is the base,
    ''' so c_PGR1_PERCEPCION_GRAVADA_ must have run first. The tax and subsidy go to IMP1 and CRED.
    ''' A positive difference becomes deduction "51", and a negative one is kept as a negative
    ''' amount in "51A". Example: tax 500 and subsidy 200 give 51 = 300; tax 100 and subsidy 250
    ''' give 51A = −150. A difference of exactly 0 leaves both concepts as they arrived.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(
                          ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTrabajador As CLS_TRABAJADORc
        Try
            lTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim ImporteCalculoIsr As Double = .Item("PGR1").Total
                Dim isr As Double = 0
                Dim sub_ As Double = 0
                Dim isr_sub As Double = 0

                If ImporteCalculoIsr > 0 Then
                    isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, ImporteCalculoIsr)
                    sub_ = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, ImporteCalculoIsr)

                End If

                .Item("IMP1").Total = isr
                .Item("CRED").Total = sub_
                isr_sub = .Item("IMP1").Total - .Item("CRED").Total

                If isr_sub > 0 Then
                    .Item("51").Total = isr_sub
                    .Item("51A").Total = 0
                ElseIf isr_sub < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = isr_sub
                End If

                ' Captures override the table result: a captured 51 clears 51A, and a captured 51A
                ' clears 51. The 51A check runs second, so if both are captured, 51A keeps its
                ' value and 51 ends at 0. A captured concept with all fields at 0 keeps the
                ' computed total.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & lTrabajador.Clave.Trim & "): " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes the monthly-table tax, used when Tabla_Ispt is "99" and by the year-end bonus run.
    ''' When "51" is not captured, it builds a monthly base, prices it with the CLS_TABLAS_IMPUESTOS
    ''' brackets, and turns the monthly tax, subsidy and credit into amounts for this period. A
    ''' month's first period prorates them by days. Later periods subtract the month's earlier
    ''' results from mANUALES, so each period carries only the difference. The net goes into "51" or
    ''' "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_(
                           ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Dim lPeriodo As CLS_PERIODO
        Dim mANUALESCollection As CLS_COLLECTION_CONCEPTOS

        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim ImpEP As Double
        Dim LimiteInferiorSub As Double
        Dim CuotaFijaSub As Double
        Dim ExcedenteSub As Double
        Dim DiasP As Double
        Dim DiasA As Double
        Dim Imp As Double

        Try
            mANUALESCollection = mANUALES
            With mCONCEPTOS.Item("51")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    mCol = mCONCEPTOS
                    lPeriodo = mPERIODO
                    ' These are the days paid in this run: worked, vacation and pending days. The
                    ' day steps and p_05_DIAS_PENDIENTES_ must already have run.
                    Dim DiasTrabAct As Double = (mCol.Item("DVIG").Total + mCol.Item("DIAS").Total + mCol.Item("DPEND").Total)
                    Dim DiasTrabAnt As Double = mANUALESCollection.Item("DVIG").AcumuladoMensual
                    Dim DiasPendAnt As Double = mANUALESCollection.Item("DPEND").AcumuladoMensual
                    Dim DiasVacAnt As Double = mANUALESCollection.Item("DIAS").AcumuladoMensual
                    Dim BaseGravable As Double
                    ' In a month's first ordinary period, the base projects PGR1 to 30 days, e.g.
                    ' 4500 over 15 days gives 9000; zero days give 0. A special PTU period uses
                    ' PGR1 plus the month's earlier PGR1, and a special non-PTU period leaves the
                    ' base at 0. Later periods use PGR1 plus the month's earlier PGR1, which is
                    ' the real month-to-date income.
                    If lPeriodo.IsMesInicio Then
                        If Not mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then

                            If DiasTrabAct > 0 Then
                                BaseGravable = mCol.Item("PGR1").Total / DiasTrabAct * 30
                            Else
                                BaseGravable = 0
                            End If
                        ElseIf mPERIODO.IsPtu Then
                            BaseGravable = mCol.Item("PGR1").Total + mANUALESCollection.Item("PGR1").AcumuladoMensual
                        End If
                    Else

                        BaseGravable = mCol.Item("PGR1").Total + mANUALESCollection.Item("PGR1").AcumuladoMensual
                    End If

                    ' A captured PGR1 replaces the taxable total, and the base is projected again
                    ' over DiasTrabAct, whichever branch set it above. A Cap1 of 0 sets PGR1 to 0.
                    If mCol.Item("PGR1").Capturado Then
                        If mCol.Item("PGR1").Cap1 <> 0 Then
                            mCol.Item("PGR1").Total = mCol.Item("PGR1").Cap1
                            BaseGravable = mCol.Item("PGR1").Total / DiasTrabAct * 30
                        Else
                            mCol.Item("PGR1").Total = 0
                            BaseGravable = mCol.Item("PGR1").Total / DiasTrabAct * 30
                        End If
                    End If
                    Dim auxCtoBase As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
                    Dim auxCtoSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
                    Dim auxPerdidaCalc As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)
                    'CALCULO DE IMPUESTO BASE
                    LimiteInferior = auxCtoBase.LimiteInferior
                    CuotaFija = auxCtoBase.CuotaFija
                    Excedente = auxCtoBase.Excedente / 100
                    ' The bracket tax is (base − lower limit) × rate + fixed fee. Example: base
                    ' 9000, limit 8000, rate 20 percent and fee 600 give 800. In a first period
                    ' with 15 days that becomes 800 / 30 × 15 = 400. In a later period it is 800
                    ' minus the IMP1 already charged this month.
                    ImpEP = ((BaseGravable - LimiteInferior) * Excedente) + CuotaFija

                    If lPeriodo.IsMesInicio Then
                        If Not mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                            mCol.Item("IMP1").Total = ImpEP / 30 * DiasTrabAct
                        ElseIf mPERIODO.IsPtu Then
                            mCol.Item("IMP1").Total = ImpEP
                        End If
                    Else
                        mCol.Item("IMP1").Total = ImpEP - mANUALESCollection.Item("IMP1").AcumuladoMensual
                    End If

                    'CALCULO DE SUBSIDIO BASE
                    LimiteInferiorSub = auxCtoSub.LimiteInferior
                    CuotaFijaSub = auxCtoSub.CuotaFija
                    ExcedenteSub = auxCtoSub.Excedente / 100
                    ' DiasP is the subsidy formula scaled by FactorSubcidio, and SUBN subtracts it
                    ' from the unscaled formula. SUBN therefore equals the formula × (1 −
                    ' FactorSubcidio). It is then prorated, or reduced by the month's earlier
                    ' SUBN, in the same way as IMP1.
                    DiasP = ((((BaseGravable - LimiteInferiorSub) * Excedente * ExcedenteSub) + CuotaFijaSub) * gPARAMS02.FactorSubcidio)
                    If lPeriodo.IsMesInicio Then
                        If Not mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                            mCol.Item("SUBN").Total = ((((BaseGravable - LimiteInferiorSub) * Excedente * ExcedenteSub) + CuotaFijaSub) - DiasP) / 30 * DiasTrabAct
                        ElseIf mPERIODO.IsPtu Then
                            mCol.Item("SUBN").Total = (((BaseGravable - LimiteInferiorSub) * Excedente * ExcedenteSub) + CuotaFijaSub) - DiasP
                        End If
                    Else
                        mCol.Item("SUBN").Total = (((BaseGravable - LimiteInferiorSub) * Excedente * ExcedenteSub) + CuotaFijaSub - DiasP) - mANUALESCollection.Item("SUBN").AcumuladoMensual
                    End If
                    'CALCULO DE CREDITO BASE SUSPENDIDO PERO SI OCUPA PERDIDAS
                    DiasA = auxPerdidaCalc.CuotaFija

                    ' CRED is the fixed fee of table 115 for the base. It is prorated in a first
                    ' ordinary period, 0 in a PTU period, and otherwise reduced by the month's
                    ' earlier CRED. A capture then replaces it with Cap1, or with 0.
                    If lPeriodo.IsMesInicio Then
                        If Not mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                            mCol.Item("CRED").Total = DiasA / 30 * DiasTrabAct
                        ElseIf mPERIODO.IsPtu Then
                            mCol.Item("CRED").Total = 0
                        End If
                    Else
                        mCol.Item("CRED").Total = DiasA - mANUALESCollection.Item("CRED").AcumuladoMensual
                    End If

                    If mCol.Item("CRED").Capturado Then
                        If mCol.Item("CRED").Cap1 <> 0 Then
                            mCol.Item("CRED").Total = mCol.Item("CRED").Cap1
                        Else
                            mCol.Item("CRED").Total = 0
                        End If
                    End If

                    ' Nets IMP1 against the SUBS and CRED totals as they stand in the collection.
                    ' SUBS is read here, not computed.
                    Imp = mCol.Item("IMP1").Total - (mCol.Item("SUBS").Total + mCol.Item("CRED").Total)
                    If Imp > 0 Then
                        mCol.Item("51").Total = Imp
                        mCol.Item("51A").Total = 0
                    Else
                        ' When the result is zero or negative: a month's first ordinary period
                        ' stores it as a negative 51A, a PTU period sets 51A to 0, and a special
                        ' non-PTU period leaves 51A unchanged. In later periods, the month's
                        ' difference is prorated by days only when no taxable income was
                        ' accumulated earlier in the month.
                        If lPeriodo.IsMesInicio Then
                            mCol.Item("51").Total = 0
                            If Not mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                                mCol.Item("51A").Total = Imp
                            ElseIf mPERIODO.IsPtu Then
                                mCol.Item("51A").Total = 0
                            End If
                        Else
                            mCol.Item("51").Total = 0
                            If mANUALESCollection.Item("PGR1").AcumuladoMensual = 0 Then
                                Imp = (Imp / 30) * DiasTrabAct
                                mCol.Item("51A").Total = Imp
                            Else
                                mCol.Item("51A").Total = Imp
                            End If
                        End If

                    End If
                    ' A negative IMP1 is moved, as a positive amount, into concept "800", and both
                    ' 51 and 51A are set to 0, overriding the branches above.
                    If mCol.Item("IMP1").Total < 0 Then
                        mCol.Item("800").Total = (mCol.Item("IMP1").Total * -1)
                        mCol.Item("51").Total = 0
                        mCol.Item("51A").Total = 0
                    End If

                    ' A captured 51A is applied last, so it overrides every computed value; a Cap1
                    ' of 0 forces 0.
                    If mCol.Item("51A").Capturado Then
                        If mCol.Item("51A").Cap1 <> 0 Then
                            mCol.Item("51A").Total = mCol.Item("51A").Cap1
                        Else
                            mCol.Item("51A").Total = 0
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.d_51_ISPT_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes extra tax for payments under Reglamento 86 and sums it into "51B" unless 51B is
    ''' captured. Each payment is spread to a monthly share (amount / 365 × 30). The marginal rate
    ''' is the tax on a 30-day salary plus that share, less the tax on the salary alone, divided by
    ''' the share, and it applies to the whole payment. Example: 7300 gives a share of 600; tax on
    ''' 12000 is 1500 and on 12600 is 1620, so the rate is 0.2 and the tax is 1460.
    ''' </summary>
    Public Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Dim ImpSalCorrecto As Double
        Dim DiasTrab As Integer
        Dim ResCP As New CLS_IMPUESTOS
        Dim Res30 As New CLS_IMPUESTOS
        Dim ResCM As New CLS_IMPUESTOS
        Try
            With mTRABAJADOR
                mCol = mCONCEPTOS
                DiasTrab = 30
                ImpSalCorrecto = .SueldoDiario * DiasTrab
                ResCP.CalculoReglamento113_(ImpSalCorrecto)
                Dim isr86 As Double
                ' For the year-end bonus, a captured 51B or 51D supplies the amount from its Cap1,
                ' with 51B checked first. A share of 0 gives 0 without dividing.
                If mCol.Item("30").Reglamento = 86 Then
                    If mCol.Item("51B").Capturado Then
                        isr86 = mCol.Item("51B").Cap1
                    ElseIf mCol.Item("51D").Capturado Then
                        isr86 = mCol.Item("51D").Cap1
                    Else
                        Dim Per30NE As Double
                        Dim Per30D As Double
                        Dim ImpSalMas30 As Double
                        Dim IsrMas30 As Double
                        Dim RevisionImporte As Double
                        Dim Delta30 As Double

                        Per30NE = mCol.Item("30").Total - mCol.Item("EX30").Total
                        Per30D = Per30NE / 365 * DiasTrab
                        ImpSalMas30 = ImpSalCorrecto + Per30D
                        Res30.CalculoReglamento113_(ImpSalMas30)
                        IsrMas30 = Res30.ISPT - ResCP.ISPT

                        If Per30D <> 0 Then
                            Delta30 = IsrMas30 / Per30D
                            RevisionImporte = Per30NE * Delta30
                            isr86 = RevisionImporte
                        Else
                            isr86 = 0
                        End If
                    End If
                Else
                    isr86 = 0
                End If

                Dim isr21 As Double
                If mCol.Item("21").Reglamento = 86 Then
                    Dim Per21NE As Double
                    Dim Per21D As Double
                    Dim ImpSalMas21 As Double
                    Dim IsrMas21 As Double
                    Dim RevisionImporte As Double
                    Dim Delta21 As Double

                    ' The vacation premium uses Total − EX21, its taxable part. "48" and "04"
                    ' below use their whole Total, with no exempt part removed.
                    Per21NE = mCol.Item("21").Total - mCol.Item("EX21").Total
                    Per21D = Per21NE / 365 * DiasTrab
                    ImpSalMas21 = ImpSalCorrecto + Per21D
                    ' ResCM is reused by the "21", "48" and "04" blocks. Each block reads ISPT
                    ' right after its own CalculoReglamento113_ call.
                    ResCM.CalculoReglamento113_(ImpSalMas21)
                    IsrMas21 = ResCM.ISPT - ResCP.ISPT

                    If Per21D <> 0 Then
                        Delta21 = IsrMas21 / Per21D
                        RevisionImporte = Per21NE * Delta21
                        isr21 = RevisionImporte
                    Else
                        isr21 = 0
                    End If
                Else
                    isr21 = 0
                End If

                Dim isr48 As Double
                If mCol.Item("48").Reglamento = 86 Then
                    Dim Per48 As Double
                    Dim Per48D As Double
                    Dim ImpSalMas48 As Double
                    Dim IsrMas48 As Double
                    Dim RevisionImporte As Double
                    Dim Delta48 As Double

                    Per48 = mCol.Item("48").Total
                    Per48D = Per48 / 365 * DiasTrab
                    ImpSalMas48 = ImpSalCorrecto + Per48D
                    ResCM.CalculoReglamento113_(ImpSalMas48)
                    IsrMas48 = ResCM.ISPT - ResCP.ISPT

                    If Per48D <> 0 Then
                        Delta48 = IsrMas48 / Per48D
                        RevisionImporte = Per48 * Delta48
                        isr48 = RevisionImporte
                    Else
                        isr48 = 0
                    End If
                Else
                    isr48 = 0
                End If

                Dim isr04 As Double
                If mCol.Item("04").Reglamento = 86 Then
                    Dim Per04 As Double
                    Dim Per04D As Double
                    Dim ImpSalMas04 As Double
                    Dim IsrMas04 As Double
                    Dim RevisionImporte As Double
                    Dim Delta04 As Double

                    Per04 = mCol.Item("04").Total
                    Per04D = Per04 / 365 * DiasTrab
                    ImpSalMas04 = ImpSalCorrecto + Per04D
                    ResCM.CalculoReglamento113_(ImpSalMas04)
                    IsrMas04 = ResCM.ISPT - ResCP.ISPT

                    If Per04D <> 0 Then
                        Delta04 = IsrMas04 / Per04D
                        RevisionImporte = Per04 * Delta04
                        isr04 = RevisionImporte
                    Else
                        isr04 = 0
                    End If
                Else
                    isr04 = 0
                End If

                ' A captured 51B replaces the sum with Cap1, even when Cap1 is 0.
                If mCol.Item("51B").Capturado Then
                    mCol.Item("51B").Total = mCol.Item("51B").Cap1
                Else
                    mCol.Item("51B").Total = isr86 + isr21 + isr48 + isr04
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.d_51B_REGLAMENTO_86 : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes the PTU-run tax on "04" when its Reglamento is 80. It compares
    ''' CalculoReglamento113_ESPECIAL_ results for a 30-day salary with and without the "04" amount.
    ''' When both ISPT values and their difference are positive, the difference becomes "51". IMP1
    ''' and CRED then take the differences of ImpuestoCausado and CreditoAlSalario. Example: ISPT of
    ''' 1500 alone and 1900 with the amount give 51 = 400.
    ''' </summary>
    Public Function d_51B_REGLAMENTO_86_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Dim ImpSalCorrecto As Double
        Dim DiasTrab As Integer
        Dim ResCP As New CLS_IMPUESTOS
        Dim ResCPE As New CLS_IMPUESTOS
        Dim ResCM As New CLS_IMPUESTOS
        Try
            With mTRABAJADOR
                mCol = mCONCEPTOS
                DiasTrab = 30
                ImpSalCorrecto = .SueldoDiario * DiasTrab
                ResCP.CalculoReglamento113_ESPECIAL_(ImpSalCorrecto)
                Dim Cuota As Double
                Dim ImpSalMasCuota As Double
                Dim Delta80 As Double
                Dim Aj80 As Double
                Dim ISPT As Double
                Dim CSAL As Double
                Dim ISPT_ImpSalMasCuota As Double
                Dim CSAL_ImpSalMasCuota As Double
                If mCol.Item("04").Reglamento = 80 Then
                    Cuota = mCol.Item("04").Total
                    ImpSalMasCuota = ImpSalCorrecto + Cuota
                    ResCM.CalculoReglamento113_ESPECIAL_(ImpSalMasCuota)
                    ' IMP1 and CRED are cleared only inside this branch. When either ISPT is 0 or
                    ' less, they keep their incoming values and 51 becomes 0.
                    If ResCM.ISPT > 0 And ResCP.ISPT > 0 Then
                        Delta80 = ResCM.ISPT - ResCP.ISPT
                        ISPT = ResCP.ImpuestoCausado
                        CSAL = ResCP.CreditoAlSalario
                        ISPT_ImpSalMasCuota = ResCM.ImpuestoCausado
                        CSAL_ImpSalMasCuota = ResCM.CreditoAlSalario
                        mCol.Item("IMP1").Total = 0
                        mCol.Item("CRED").Total = 0

                        If Delta80 > 0 Then
                            Aj80 = Delta80
                            mCol.Item("IMP1").Total = ISPT_ImpSalMasCuota - ISPT
                            mCol.Item("CRED").Total = CSAL_ImpSalMasCuota - CSAL
                        Else
                            Aj80 = 0
                        End If

                    Else
                        Aj80 = 0
                    End If
                Else
                    Aj80 = 0
                End If

                ' At or below this daily salary, all three results are forced to 0, overriding the
                ' branch above.
                If .SueldoDiario <= 59.82 Then
                    Aj80 = 0
                    mCol.Item("IMP1").Total = 0
                    mCol.Item("CRED").Total = 0
                End If

                ' A captured 51 takes Cap1, even when it is 0. Otherwise 51 holds only the
                ' adjustment computed here, replacing any earlier value.
                If mCol.Item("51").Capturado Then
                    mCol.Item("51").Total = mCol.Item("51").Cap1
                Else
                    mCol.Item("51").Total = Aj80
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.d_51B_REGLAMENTO_86_ESPECIAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Taxes Reglamento 79 income (PGR3) at the worker's effective monthly rate. The tax on the
    ''' monthly salary, divided by that salary, gives the rate, which is then applied to PGR3.
    ''' Example: a salary of 9000 with tax 900 gives 10 percent, so a PGR3 of 2000 yields 200. A
    ''' salary of 0 or less leaves "51C" unchanged, and a capture replaces the result.
    ''' </summary>
    Public Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim ImpSalMenos3 As Double
        Dim DiasTrab As Integer
        Dim SalM3 As Double
        Dim Tasa As Double = 0
        Dim ResCM As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DaysInMonth uses the calendar month of the period start, so the monthly
                    ' salary is 28 to 31 days of SueldoDiario, not the fixed 30 used by
                    ' d_51B_REGLAMENTO_86_.
                    DiasTrab = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    ImpSalMenos3 = mTRABAJADOR.SueldoDiario * DiasTrab

                    If ImpSalMenos3 > 0 Then
                        ResCM.CalculoReglamento113_(ImpSalMenos3)
                        Tasa = ResCM.ISPT / ImpSalMenos3
                        SalM3 = mCONCEPTOS.Item("PGR3").Total * Tasa
                        .Total = SalM3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' The annual adjustment "51D" is taken only from the capture fields; without capture it keeps
    ''' its incoming value. d_51B_REGLAMENTO_86_ reads its Cap1 for the year-end bonus.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes the worker's IMSS quotas into "52". Any nonzero capture field wins regardless of
    ''' Capturado, and workers at or below the minimum pay 0. Otherwise the rates come from the
    ''' newest dbPORCIMSS row dated up to now, and five parts are summed. One part charges the
    ''' integrated salary above 3 minimum salaries. Two charge the full integrated salary over paid
    ''' plus absent days. Two charge an integrated salary capped at a multiple of the minimum, over
    ''' paid days only.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CTEIMSS As Double
        Dim lArrD As DataRow()
        Dim lDr As DataRow
        Dim PCTCVA As Double
        Dim PCTCPA As Double
        Dim PCTDPA As Double
        Dim PCTCRPA As Double
        Dim PCTIVP As Double
        Dim IntDiasNotificaVI As Integer, IntDiasNotificaVA As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        CTEIMSS = gPARAMS02.SalarioMinimoDf
                        Dim SMGDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("52").Cap1 <> 0 Then
                            .Item("52").Total = .Item("52").Cap1
                        ElseIf .Item("52").Cap2 <> 0 Then
                            .Item("52").Total = .Item("52").Cap2
                        ElseIf .Item("52").Cap3 <> 0 Then
                            .Item("52").Total = .Item("52").Cap3

                        Else
                            If mTRABAJADOR.SueldoDiario <= SMGDF Then
                                .Item("52").Total = 0.0
                            Else
                                Dim MontoSBC As Double
                                MontoSBC = (.Item("DIAS").Total * .Item("21").Total + .Item("30").Total) / 365
                                Dim lMontoDTrab As Double
                                lMontoDTrab = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                                Dim lSUELDOINTEGRADO As Double = mTRABAJADOR.SueldoIntegrado
                                ' The filter embeds Now as text, so the comparison depends on the
                                ' current culture's date format and on the FECHA column type.
                                ' Sorting by FECHA DESC makes lArrD(0) the most recent applicable
                                ' row. With no row, every rate stays 0.
                                lArrD = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                                If lArrD.Length > 0 Then
                                    lDr = lArrD(0)

                                    ' Each rate or multiple defaults to 0 when its column is
                                    ' DBNull.
                                    PCTCVA = IIf(Not IsDBNull(lDr("cpt")), lDr("cpt"), 0)
                                    PCTCPA = IIf(Not IsDBNull(lDr("pdt")), lDr("pdt"), 0)
                                    PCTDPA = IIf(Not IsDBNull(lDr("crpt")), lDr("crpt"), 0)
                                    PCTCRPA = IIf(Not IsDBNull(lDr("ivt")), lDr("ivt"), 0)
                                    PCTIVP = IIf(Not IsDBNull(lDr("cvt")), lDr("cvt"), 0)
                                    IntDiasNotificaVI = IIf(Not IsDBNull(lDr("cvst")), lDr("cvst"), 0)
                                    IntDiasNotificaVA = IIf(Not IsDBNull(lDr("ivst")), lDr("ivst"), 0)
                                End If

                                ' CInt rounds to the nearest integer, with halves to even.
                                ' Fractional day counts, such as those set by
                                ' p_04_CLAUSULA_26_CC_, are therefore rounded here, e.g. 5.48
                                ' becomes 5.
                                Dim DiasNominaActual As Integer = CInt(.Item("DVIG").Total + .Item("DPEND").Total + .Item("DIAS").Total)
                                Dim Ausentismo As Integer = CInt(.Item("DAUS").Total)
                                Dim Incapacidad As Integer = CInt(.Item("DINCAP").Total)

                                ' Only the integrated salary above 3 minimum salaries is charged,
                                ' and a negative result is floored to 0. Example: integrated 800,
                                ' minimum 200, rate 0.4 percent and 15 days give (800 − 600) ×
                                ' 0.004 × 15 = 12.
                                Dim CVA As Double = (lSUELDOINTEGRADO - (CTEIMSS * 3)) * (PCTCVA / 100) * (DiasNominaActual + Ausentismo)
                                If CVA < 0 Then
                                    CVA = 0
                                End If
                                Dim CPA As Double = lSUELDOINTEGRADO * (PCTCPA / 100) * (DiasNominaActual + Ausentismo)
                                Dim DPA As Double = lSUELDOINTEGRADO * (PCTDPA / 100) * (DiasNominaActual + Ausentismo)
                                Dim CRPA As Double

                                ' Caps the base at the notification multiple times the minimum:
                                ' with a multiple of 25 and a minimum of 200, an integrated salary
                                ' of 6000 is charged as 5000. These two parts use paid days only,
                                ' without absences.
                                If mTRABAJADOR.SueldoIntegrado >= (IntDiasNotificaVA * CTEIMSS) Then
                                    CRPA = (CTEIMSS * IntDiasNotificaVA) * (PCTCRPA / 100) * DiasNominaActual
                                Else
                                    CRPA = mTRABAJADOR.SueldoIntegrado * (PCTCRPA / 100) * DiasNominaActual
                                End If

                                Dim IVP As Double
                                If mTRABAJADOR.SueldoIntegrado >= (IntDiasNotificaVI * CTEIMSS) Then
                                    IVP = (CTEIMSS * IntDiasNotificaVI) * (PCTIVP / 100) * DiasNominaActual
                                Else
                                    IVP = mTRABAJADOR.SueldoIntegrado * (PCTIVP / 100) * DiasNominaActual
                                End If
                                If CVA < 0 Then
                                    CVA = 0
                                End If

                                .Item("52").Total = CVA + CPA + DPA + CRPA + IVP

                                .Item("52A").Total = 0
                            End If
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues "53" only in a month's last period and only when not captured. Type "SB"
    ''' pays the fixed CuotaSindicalMonto, and "SA" pays 10 per DVIG day. "SC" prorates the monthly
    ''' amount over 30 days, e.g. 300 / 30 × 15 = 150. Other types, and other periods, keep the
    ''' incoming Total. As a deduction it has no exempt or taxable part.
    ''' </summary>
    Public Overridable Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("53")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mPERIODO.IsMesFin Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            .Total = mCONCEPTOS.Item("DVIG").Total * 10
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SC" Then
                            .Total = gPARAMS02.CuotaSindicalMonto
                            .Total = (.Total / 30) * mCONCEPTOS.Item("DVIG").Total
                        End If
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Union registration "53A" charges type "SA" a fixed 2 when not captured; other types keep the
    ''' incoming Total.
    ''' </summary>
    Public Overridable Function d_53A_INSCRIPCION_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("53A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        .Total = 2
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_INSCRIPCION_SINDICAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' The canteen deduction "54" defaults to the attendance bonus total "41", so
    ''' p_41_PREMIO_ASISTENCIA_ must run before it.
    ''' </summary>
    Public Function d_54_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("54")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("41").Total
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_COMEDOR_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Handles a balance-driven deduction. A capture sets the amount; otherwise a concept with
    ''' IsManejaSaldo is computed by fnCALCULaSALDoCONCEPTo from mSALDOS with operation "N". In
    ''' ProcesarCalculoNomina, fnAplicaSaldoSyDeducciones has already made the same call for every
    ''' deduction, so this is a second call for "55". Without capture and without balance handling,
    ''' Total stays as it arrived.
    ''' </summary>
    Public Function d_55_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("55")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("55"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_ANTICIPO_SUELDO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Personal loan "60" uses the same capture-then-balance rule as d_55_ANTICIPO_SUELDO_, with
    ''' zero Exento and Gravado.
    ''' </summary>
    Public Function d_60_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("60")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("60"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_PERSONAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Other withholdings "61" use the capture-then-balance rule. c_01A_DIVISAS_EXTRANJERAS_ can
    ''' make this concept captured beforehand.
    ''' </summary>
    Public Function d_61_OTRAS_RETENCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("61")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("61"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_OTRAS_RETENCIONES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Savings fund "62" uses the capture-then-balance rule; without a balance it keeps its
    ''' incoming Total.
    ''' </summary>
    Public Function d_62_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("62")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("62"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund loan "63" uses the capture-then-balance rule through fnCALCULaSALDoCONCEPTo
    ''' with operation "N".
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("63")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("63"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Deduction "64" uses the capture-then-balance rule; all capture fields at zero give 0.
    ''' </summary>
    Public Function d_64_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("64")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("64"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_FONACOT_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes credit discount "65" by TipoCredito when not captured; a capture takes Cap1, or 0.
    ''' Types 1 and 4 charge a percentage of SueldoIntegrado over the paid days (DVIG + DPEND +
    ''' DIAS). Credits granted on or before the fixed cutoff date take that percentage from
    ''' gdtDESCUENTOsINFONAVIT. Type 2 prorates a fixed monthly amount over the days of the month,
    ''' and type 3 prorates a multiple of SalarioMinimoDf over lbimestre. Any other type keeps the
    ''' incoming Total.
    ''' </summary>
    Public Function d_65_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim FechaCredCerro As DateTime = New DateTime(1998, 1, 30)
        Dim lCol As CLS_COLLECTION_CONCEPTOS
        Dim lTrabajador As CLS_TRABAJADORc
        Dim lPeriodo As CLS_PERIODO
        Dim lArrD As DataRow()
        Dim SMGDF As Double
        Dim lNCI As Double
        Dim lNCI_DESCUENTO As Double
        Try

            lTrabajador = mTRABAJADOR
            lCol = mCONCEPTOS
            lPeriodo = mPERIODO

            Dim lbimestre As Integer
            ' lbimestre is the day-count divisor for type 3, chosen by the month of the period
            ' start.
            If DateAndTime.Month(lPeriodo.FechaInicial) = 1 Or DateAndTime.Month(lPeriodo.FechaInicial) = 2 Then
                lbimestre = 59
            ElseIf DateAndTime.Month(lPeriodo.FechaInicial) = 7 Or DateAndTime.Month(lPeriodo.FechaInicial) = 8 Then
                lbimestre = 62
            Else
                lbimestre = 61
            End If

            Dim lDIASB6162 As Integer = lPeriodo.Dias

            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    If lTrabajador.TipoCredito = 1 Or lTrabajador.TipoCredito = 4 Then
                        Dim DiasCredito As Double = lCol.Item("DVIG").Total
                        If lTrabajador.FechaOtorgamiento <= FechaCredCerro Then
                            SMGDF = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            lNCI = lTrabajador.SueldoIntegrado / SMGDF
                            ' The integrated-to-minimum ratio must be above Rango_inferior and at
                            ' most Rango_superior. A ValorCredito of 20, 25 or 30 selects that
                            ' percentage column, and any other value is used as the percentage
                            ' itself. With no matching row the percentage is 0.
                            lArrD = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lNCI & " AND Rango_superior >= " & lNCI)
                            Dim lValor As Double = 0
                            If lArrD.Length > 0 Then
                                If lTrabajador.ValorCredito = 20 Then
                                    lValor = lArrD(0).Item("20%")
                                ElseIf lTrabajador.ValorCredito = 25 Then
                                    lValor = lArrD(0).Item("25%")
                                ElseIf lTrabajador.ValorCredito = 30 Then
                                    lValor = lArrD(0).Item("30%")
                                Else
                                    lValor = lTrabajador.ValorCredito
                                End If
                            End If
                            lNCI_DESCUENTO = lValor
                            ' Example: percentage 20, integrated salary 400 and 15 paid days give
                            ' 20 × 400 × 15 / 100 = 1200.
                            .Item("65").Total = ((lNCI_DESCUENTO * (lTrabajador.SueldoIntegrado * (DiasCredito + lCol.Item("DPEND").Total + lCol.Item("DIAS").Total))) / 100)
                        Else
                            .Item("65").Total = ((lTrabajador.ValorCredito * (lTrabajador.SueldoIntegrado * (DiasCredito + lCol.Item("DPEND").Total + lCol.Item("DIAS").Total))) / 100)
                        End If
                    ElseIf lTrabajador.TipoCredito = 2 Then
                        ' This is the amount × paid days / days in the month: ValorCredito 3000, a
                        ' 30-day month and 15 paid days give 1500.
                        .Item("65").Total = (lTrabajador.ValorCredito) / (DateTime.DaysInMonth(lPeriodo.FechaInicial.Year, lPeriodo.FechaInicial.Month) / (lCol.Item("DVIG").Total + lCol.Item("DPEND").Total + lCol.Item("DIAS").Total))
                    ElseIf lTrabajador.TipoCredito = 3 Then
                        SMGDF = gPARAMS02.SalarioMinimoDf
                        ' Example: minimum 200, ValorCredito 10, lbimestre 61 and 15 paid days
                        ' give 200 × 10 × 2 × 15 / 61 ≈ 983.61.
                        .Item("65").Total = SMGDF * lTrabajador.ValorCredito * 2 / (lbimestre / (lCol.Item("DVIG").Total + lCol.Item("DPEND").Total + lCol.Item("DIAS").Total))
                    End If


                    ' In the bimester's first period, PolizaSeguroInfonavit is added once, and
                    ' only to a positive computed discount; captured amounts skip this step.
                    If lPeriodo.IsBimestreInicio Then
                        If .Item("65").Total > 0 Then
                            .Item("65").Total += gPARAMS02.PolizaSeguroInfonavit
                        End If

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_CREDITO_INFONAVIT_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Voucher deduction "68" uses the capture-then-balance rule and is Overridable for per-client
    ''' replacement of this one step.
    ''' </summary>
    Public Overridable Function d_68_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("68")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("68"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Other deductions "69" use the capture-then-balance rule, with zero Exento and Gravado.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("69")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("69"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Employee receivables "70" use the capture-then-balance rule; without capture and balance the
    ''' Total is kept.
    ''' </summary>
    Public Function d_70_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("70")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("70"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_CxC_EMPLEADOS_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Miscellaneous deductions "70A" use the capture-then-balance rule with operation "N".
    ''' </summary>
    Public Function d_70A_DEDUCCIONES_VARIAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("70A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If .IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTOS.Item("70A"), mSALDOS, "N")
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_DEDUCCIONES_VARIAS : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes savings-fund return "71", stored as a negative amount. Cap1 is used when it is
    ''' nonzero or Capturado is set, then Cap2, then Cap3. Otherwise the return is twice this year's
    ''' "67", plus twice this period's "67", less the "71" already returned this year. Example:
    ''' yearly 67 of 1000, 500 returned and current 67 of 100 give 2000 − 500 + 200 = 1700, stored
    ''' as −1700. Any positive result, captured or computed, is negated.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mACUMULADOS
                With mCONCEPTOS
                    If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                        .Item("71").Total = .Item("71").Cap1
                    ElseIf .Item("71").Cap2 <> 0 Then
                        .Item("71").Total = .Item("71").Cap2
                    ElseIf .Item("71").Cap3 <> 0 Then
                        .Item("71").Total = .Item("71").Cap3
                    Else
                        .Item("71").Total = (mACUMULADOS.Item("67").AcumuladoAnual * 2 - mACUMULADOS.Item("71").AcumuladoAnual)
                        .Item("71").Total += (.Item("67").Total * 2)
                    End If
                    If .Item("71").Total > 0 Then .Item("71").Total = .Item("71").Total * -1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes alimony "72". A capture sets Cap1, whatever its value. Otherwise the kardex is
    ''' loaded and CalculaPensionAlimenticia receives the current PERC, 51, 51A, 52 and NOGR totals,
    ''' so this step must run after tax and IMSS. .TipoNomina resolves to mPERIODO through the
    ''' innermost With. PERC here is still the value from the first c_PERC_PERCEPCIONES_ call.
    ''' </summary>
    Public Function d_72_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("72").Capturado Then
                            mCONCEPTOS.Item("72").Total = mCONCEPTOS.Item("72").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("72").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, _
                                                    mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, _
                                                     0, 0, 0, 0, _
                                                     0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_PENSION_ALIMENTICIA_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Rounds net pay to whole units: TOTA for cash workers and CHEQ for all others. The removed
    ''' cents are stored in "REDO" and added to DEDU. Example: 4567.38 becomes 4567 with REDO 0.38,
    ''' and 4567.62 becomes 4568 with REDO −0.38. Math.Round without a mode rounds halves to even,
    ''' so 4568.5 becomes 4568.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mfloat As Double
        Dim q As Double
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mfloat = Math.Round(.Item("TOTA").Total, 0)
                    q = .Item("TOTA").Total - mfloat
                    q = Math.Round(q, 2)
                    .Item("REDO").Total = q
                    .Item("TOTA").Total = mfloat
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    mfloat = Math.Round(.Item("CHEQ").Total, 0)
                    q = .Item("CHEQ").Total - mfloat
                    q = Math.Round(q, 2)
                    .Item("REDO").Total = q
                    .Item("CHEQ").Total = mfloat
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "CALCULOS GENERALES"
    ''' <summary>
    ''' Computes the social-welfare total "49". It adds the Totals of the keys in
    ''' ConceptosPrevisionSocial onto the existing "49" total without resetting it first. Up to the
    ''' minimum salary times the paid days, truncated to whole units, is exempt. Example: minimum
    ''' 200 and 15 days give 3000, so a total of 3500 leaves 3000 exempt and adds 500 to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lClaveConc As Object
        Dim lImporte As Double
        Dim lMontoMax As Double
        Try
            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS
                        ' Assigning the day sum to an Integer rounds it with halves to even, so
                        ' 14.5 days become 14.
                        Dim lDiasQnal As Integer = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                        lMontoMax = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * lDiasQnal
                        lMontoMax = Decimal.Truncate(lMontoMax)

                        For Each lClaveConc In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(lClaveConc).Total
                        Next

                        lImporte = IIf(.Item("49").Total <= lMontoMax, .Item("49").Total, lMontoMax)
                        .Item("EX49").Total = lImporte
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                        .Item("49").Exento = lImporte
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Sets vacation days "DIAS". A capture uses Cap1 only when it is nonzero; otherwise the
    ''' worker's DiasVacaciones is used when positive. In every other case DIAS keeps its incoming
    ''' Total. This step runs first because c_DVIG_DIAS_TRABAJADOR_ subtracts DIAS from worked days.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIAS").Capturado Then
                        If .Item("DIAS").Cap1 <> 0 Then
                            .Item("DIAS").Total = .Item("DIAS").Cap1
                        End If
                    Else
                        Dim DiasVac As Integer = mTRABAJADOR.DiasVacaciones
                        If DiasVac > 0 Then
                            .Item("DIAS").Total = DiasVac
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Sets worked days "DVIG". A capture takes Cap1, or 0. Otherwise DVIG is DiasTrabajados minus
    ''' vacation days, floored at 0, e.g. 15 − 3 = 12. Absence and disability captures later
    ''' subtract from this value.
    ''' </summary>
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTrabajador As CLS_TRABAJADORc
        Try
            lTrabajador = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        .Item("DVIG").Total = 0
                    End If
                Else
                    .Item("DVIG").Total = lTrabajador.DiasTrabajados - .Item("DIAS").Total
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTrabajador.Clave.Trim & "): " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Sets absence days "DAUS". With a capture, DAUS is Cap1 plus the worker's DiasAusentismo, and
    ''' only Cap1 is taken off DVIG. Example: Cap1 2, DiasAusentismo 1 and DVIG 12 give DAUS 3 and
    ''' DVIG 10. Without capture, DAUS equals DiasAusentismo and DVIG is unchanged.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Rest days "DDESC" are copied from the worker, with no capture rule.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DDESC")
                .Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Sets disability days "DINCAP". A capture or any nonzero Cap1 sets the count and subtracts it
    ''' from DVIG. Otherwise DiasIncapacidad is copied and DVIG is unchanged.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Resets PERC and rebuilds it as the sum of Total over type "P" concepts with Totaliza set. It
    ''' is called after the earnings and again after the deductions, so later changes to earnings
    ''' reach the net pay.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            For Each lConcepto In mCONCEPTOS
                If lConcepto.TipoConcepto.Trim = "P" And lConcepto.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += lConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU from scratch from type "D" concepts with Totaliza set, discarding any earlier
    ''' additions to DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each lConcepto In mCONCEPTOS
                If lConcepto.TipoConcepto.Trim = "D" And lConcepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += lConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Net pay for card or cheque workers is PERC − DEDU, stored in CHEQ. Other pay types leave
    ''' CHEQ as it was. TipoPago is compared after Trim and UCase.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' CHEQ1 is PERC less only "51", "59", "65" and "REDO", not the full DEDU, and it is computed
    ''' for card or cheque workers.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Net pay for cash workers is stored in TOTA; other pay types leave TOTA as it was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Replaces EXEN with the sum of Exento over every concept in the collection, whatever its
    ''' type, discarding the running additions made by the earnings methods.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConc As CLS_CONCEPTO
            Dim lMontoExen As Double = 0
            For Each lConc In mCONCEPTOS
                lMontoExen += lConc.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = lMontoExen
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Replaces PGR1, PGR2 and PGR3 with the sums of Gravado for concepts whose Reglamento is 80,
    ''' 86 or 79; other Reglamento values are not counted. A concept's taxable share therefore
    ''' reaches the tax steps only through its Gravado and Reglamento. Example: "01" with Gravado
    ''' 4500 and "19" with Gravado 200, both under Reglamento 80, give PGR1 = 4700.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConc As CLS_CONCEPTO
            Dim MontoPGR1 As Double = 0
            Dim MontoPGR2 As Double = 0
            Dim MontoPGR3 As Double = 0
            For Each lConc In mCONCEPTOS
                Select Case lConc.Reglamento
                    Case 80
                        MontoPGR1 += lConc.Gravado
                    Case 86
                        MontoPGR2 += lConc.Gravado
                    Case 79
                        MontoPGR3 += lConc.Gravado
                End Select
            Next


            mCONCEPTOS.Item("PGR1").Total = MontoPGR1
            mCONCEPTOS.Item("PGR2").Total = MontoPGR2
            mCONCEPTOS.Item("PGR3").Total = MontoPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes the payroll-tax base "2%SN". It resets the total, then adds Total ×
    ''' _2PorcientoSobreNomina for each type "P" concept that has a nonzero Total, has Totaliza set,
    ''' and whose key followed by a comma appears in Conceptos2pSn. Example: a list "01,20," and
    ''' rate 0.02, with "01" at 4500, give 90. Assigning Nothing to a Double total sets it to 0.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConc As CLS_CONCEPTO
            Dim lClaveC As String
            With mCONCEPTOS
                .Item("2%SN").Total = Nothing
                For Each lConc In mCONCEPTOS
                    lClaveC = lConc.Clave.Trim & ","
                    If InStr(gPARAMS02.Conceptos2pSn, lClaveC) And lConc.TipoConcepto.Trim = "P" And lConc.Total <> 0 And lConc.Totaliza Then
                        .Item("2%SN").Total += lConc.Total * gPARAMS02._2PorcientoSobreNomina
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Used when CalcularNomina is false. It copies the worker's disability, vacation and absence
    ''' days and zeroes the net-pay field for the pay type: CHEQ for card or cheque, TOTA otherwise.
    ''' Other concepts are left untouched.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0


                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Splits a foreign-currency salary "01A" into "61" and "50" when any 01A capture field is
    ''' nonzero. With both Cap1 and Cap2 set, the total is Cap1 × TipoCambio; otherwise a nonzero
    ''' Cap3 is taken as the amount, and if neither applies, I01A stays 0. Half the total, less
    ''' "65A", is the default for "61". Example: Cap1 1000 at rate 18 gives 18000 and a half of
    ''' 9000, so 65A of 1000 gives 61 = 8000.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasQnal As Integer
            With mPERIODO
                With mCONCEPTOS
                    DiasQnal = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    Dim SMGDF As Double = .Item("50").Total
                    Dim I01A As Double
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 AndAlso .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            I01A = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            I01A = .Item("01A").Total / 2
                        End If

                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' The derived 61 is stored back as Cap1 with Capturado set and passed
                            ' to InsertIncidencia with the worker key, so later passes through the
                            ' capture rule keep this amount.
                            .Item("61").Total = I01A - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' A captured 50.Cap1 is reduced by the current CHEQ and kept as captured.
                        ' Without a 50 capture, the default is 61 minus CHEQ, e.g. 8000 − 5000 =
                        ' 3000, so CHEQ must already hold this run's net pay.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 -= .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
            Exit Function
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lConc As CLS_CONCEPTO
                        For Each lConc In mCONCEPTOS
                            Dim lTRUE As Boolean = InStr(gPARAMS02.ConceptosIETU, lConc.Clave.Trim) <> 0
                        Next

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision PIMSP and its parts PROIV and PROCV. Rates come from
    ''' the newest dbPORCIMSS row dated up to now. cfp, cpp, pdp, crpp, ivp, guard and ivst are read
    ''' without DBNull guards, so a null in any of them raises and its message is shown. Most parts
    ''' charge period days less disability days. The risk, PROIV, PROGUARD and PROCV parts also
    ''' remove absence days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lArrD As DataRow()
        Dim lDr As DataRow
        Dim SMGDF As Double
        Dim SMGDFT3 As Double
        Dim SMGDFT25 As Double
        Dim PCTCVP As Double
        Dim PCTCPP As Double
        Dim PCTDPP As Double
        Dim PCTCRPP As Double
        Dim PCTIVP As Double
        Dim PCTGUARD As Double, PCTIVST As Double
        Dim RETIRO As Double
        Dim CVP As Double, APINFONAVIT As Double

        Try
            With mPERIODO
                With mCONCEPTOS

                    SMGDF = gPARAMS02.SalarioMinimoDf
                    SMGDFT25 = SMGDF * 25
                    SMGDFT3 = SMGDF * 3

                    lArrD = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If lArrD.Length > 0 Then
                        lDr = lArrD(0)

                        PCTCVP = lDr("cfp")
                        PCTCPP = lDr("cpp")
                        PCTDPP = lDr("pdp")
                        PCTCRPP = lDr("crpp")
                        PCTIVP = lDr("ivp")
                        PCTGUARD = lDr("guard")
                        PCTIVST = lDr("ivst")
                        RETIRO = IIf(Not IsDBNull(lDr("retiro")), lDr("retiro"), 0)
                        CVP = IIf(Not IsDBNull(lDr("cvp")), lDr("cvp"), 0)
                        APINFONAVIT = IIf(Not IsDBNull(lDr("APINF")), lDr("APINF"), 0)
                    End If


                    'Provisión de IMSS
                    Dim DIAUS As Integer = .Item("DAUS").Total
                    Dim DINCAP As Integer = .Item("DINCAP").Total
                    Dim RIESTRAB As Double


                    ' The work-risk rate is looked up by worker key, and with no row the risk part
                    ' is 0.
                    lArrD = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If lArrD.Length > 0 Then
                        lDr = lArrD(0)
                        RIESTRAB = lDr("RIESGO_TRABAJO")
                    Else
                        RIESTRAB = 0
                    End If

                    Dim PROCVP As Double
                    Dim PROCPP As Double
                    Dim PRODPP As Double
                    Dim PROGUARD As Double
                    Dim PROIVST As Double
                    Dim PROCVP2 As Double
                    ' This part is a fixed quota on the minimum salary, not on the worker's
                    ' salary. The next part charges only the integrated salary above 3 minimum
                    ' salaries: an integrated salary of 800 with a minimum of 200 charges 200 per
                    ' day.
                    PROCVP = SMGDF * (mPERIODO.Dias - DINCAP) * (PCTCVP / 100)
                    If mTRABAJADOR.SueldoIntegrado > SMGDFT3 Then
                        PROCPP = (mTRABAJADOR.SueldoIntegrado - SMGDFT3) * (mPERIODO.Dias - DINCAP) * (PCTCPP / 100)
                    Else
                        PROCPP = 0
                    End If

                    PRODPP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DINCAP) * (PCTDPP / 100))
                    Dim PROCRPP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DINCAP) * (PCTCRPP / 100)
                    Dim PROCSTRAB As Double

                    PROCSTRAB = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DINCAP + DIAUS)) * (RIESTRAB / 100)

                    ' At or above 25 minimum salaries, the base changes from the integrated salary
                    ' to SMGDF × the ivst column value. PROCVP2 below follows the same rule.
                    If mTRABAJADOR.SueldoIntegrado >= SMGDFT25 Then
                        PROIVST = SMGDF * PCTIVST * (mPERIODO.Dias - (DINCAP + DIAUS)) * (PCTIVP / 100)
                    Else
                        PROIVST = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DINCAP + DIAUS)) * (PCTIVP / 100)
                    End If
                    PROGUARD = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DINCAP + DIAUS)) * (PCTGUARD / 100)
                    If mTRABAJADOR.SueldoIntegrado >= SMGDFT25 Then
                        PROCVP2 = SMGDF * PCTIVST * (mPERIODO.Dias - (DINCAP + DIAUS)) * (CVP / 100)
                        Dim vTemp1 As Double = .Item("DVIG").Total
                        Dim vTemp2 As Double = .Item("DIAS").Total
                        Dim vTemp3 As Double = .Item("DPEND").Total
                        Dim vTemp4 As Double = APINFONAVIT / 100
                    Else
                        PROCVP2 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DINCAP + DIAUS)) * (CVP / 100)
                        Dim vTemp0 As Double = mTRABAJADOR.SueldoIntegrado
                        Dim vTemp1 As Double = .Item("DVIG").Total
                        Dim vTemp2 As Double = .Item("DIAS").Total
                        Dim vTemp3 As Double = .Item("DPEND").Total
                        Dim vTemp4 As Double = APINFONAVIT / 100
                    End If
                    .Item("PROIV").Total = PROIVST
                    .Item("PROCV").Total = PROCVP2
                    .Item("PIMSP").Total = PROCVP + PROCPP + PRODPP + PROCRPP + PROCSTRAB + PROIVST + PROGUARD + PROCVP2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' The PINFP provision is the integrated salary × (period days − absence days) × 0.05, e.g. 500
    ''' × 14 × 0.05 = 350. DAUS is rounded to an Integer on assignment.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'Provisión INFONAVIT
                    Dim DIAUS As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIAUS) * 0.05)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Computes the year-end bonus provision. Seniority is DateDiff years from FechaIngreso to the
    ''' period end, plus 1, and it selects dias_aguinaldo. The provision is days / 365 × paid days ×
    ''' SueldoDiario, e.g. 15 / 365 × 15 × 400 ≈ 246.58. No matching row gives 0. FechaIngreso is
    ''' used as it is, with no FechaAlta fallback.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lArrD As DataRow()
        Dim PROAG As Double
        Try
            With mCONCEPTOS
                Dim lYearWork As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                lArrD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lYearWork & "'")

                If lArrD.Length > 0 Then
                    Dim diasAguinaldo As Integer = CInt(lArrD(0)("dias_aguinaldo"))
                    PROAG = diasAguinaldo / 365 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = PROAG
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' The vacation-premium provision uses the same seniority lookup: dias_vacaciones / 365 × paid
    ''' days × SueldoDiario × porcentaje_prima / 100, e.g. 12 / 365 × 15 × 400 × 0.25 ≈ 49.32.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lArrD As DataRow()
        Dim PROPV As Double
        Try
            With mCONCEPTOS
                Dim lYearWork As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                lArrD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lYearWork & "'")

                If lArrD.Length > 0 Then
                    Dim diasVacaciones As Integer = CInt(lArrD(0)("dias_vacaciones"))
                    Dim porcentajePrima As Double = CDbl(lArrD(0)("porcentaje_prima"))
                    PROPV = diasVacaciones / 365 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentajePrima / 100)
                End If

                .Item("PROPV").Total = PROPV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' The vacation provision is dias_vacaciones / 365 × paid days × SueldoDiario, e.g. 12 / 365 ×
    ''' 15 × 400 ≈ 197.26, and 0 without a matching row.
    ''' </summary>
    Public Function c_PROVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lArrD As DataRow()
        Dim PROVAC As Double
        Try
            With mCONCEPTOS
                Dim lYearWork As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                lArrD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lYearWork & "'")

                If lArrD.Length > 0 Then
                    PROVAC = CInt(lArrD(0)("dias_vacaciones")) / 365 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROVAC").Total = PROVAC
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROVAC_PROVISION_VACACIONES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' The SAR provision is the integrated salary × (period days − absence days) × 0.02, e.g. 500 ×
    ''' 14 × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Provisión SAR
                Dim SAR As Double
                Dim DIAUS As Integer = .Item("DAUS").Total
                SAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIAUS) * 0.02
                .Item("SAR").Total = SAR

            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
            Exit Function
        End Try
    End Function
#End Region
#Region "FUNCIONES"
    ''' <summary>
    ''' Adds a concept's taxable share, Total − Exento, to PGR1, PGR2 or PGR3 for Reglamento 80, 86
    ''' or 79; any other value adds nothing. Unlike c_PGR1_PERCEPCION_GRAVADA_, it accumulates and
    ''' does not reset the totals.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Handles each balance-driven concept. A capture takes Cap1 only when it is positive, and 0
    ''' otherwise. Without capture, CalculaSaldoConcepto runs with the negated IsRestaSaldo flag.
    ''' Concepts without IsManejaSaldo are skipped.
    ''' </summary>
    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Try
            For Each mConcepto In mCONCEPTOS
                If mConcepto.IsManejaSaldo Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 > 0 Then

                            mConcepto.Total = mConcepto.Cap1
                        Else
                            mConcepto.Total = 0


                        End If
                    Else
                        CalculaSaldoConcepto(mConcepto, mSALDOS, Not mConcepto.IsRestaSaldo)

                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.fnSALDOsDEDUCCIONES : " & ex.Message)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Applies the capture rule to every type "D" concept, matched case-insensitively. Without
    ''' capture, it computes balance-driven deductions through fnCALCULaSALDoCONCEPTo with Operacion
    ''' when AplicaSaldos is True. Every deduction leaves with Exento and Gravado at 0, so later
    ''' sums of those fields get nothing from deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mconcepto As CLS_CONCEPTO
        Try
            For Each mconcepto In mCONCEPTOS
                If mconcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mconcepto.Capturado Then
                        If mconcepto.Cap1 <> 0 Then
                            mconcepto.Total = mconcepto.Cap1
                        ElseIf mconcepto.Cap2 <> 0 Then
                            mconcepto.Total = mconcepto.Cap2
                        ElseIf mconcepto.Cap3 <> 0 Then
                            mconcepto.Total = mconcepto.Cap3
                        Else
                            mconcepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mconcepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mconcepto, mSALDOS, Operacion)

                            End If
                        End If
                    End If
                    mconcepto.Exento = 0
                    mconcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
            Exit Sub
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs the stored procedure sp_CAL_Get_No_Prima_ for the worker key and returns cap1 from the
    ''' first row, or 0 when no row comes back. The Using block closes the connection on every exit,
    ''' and CommandTimeout is in seconds. On an error the message is shown and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim dt As DataTable = New DataTable()
        Try
            Using cnx As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnx.Open()
            Dim _command As New SqlClient.SqlCommand
            With _command
                .Connection = cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAL_Get_No_Prima_"
                .Parameters.Add("@clave_trabajador", clave_trabajador)
            End With

            Dim da As New SqlClient.SqlDataAdapter(_command)
            da.Fill(dt)


            Dim cap As Double

            If dt.Rows.Count > 0 Then
                cap = dt.Rows(0)("cap1")
            End If
            Return cap
            End Using

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the normal payroll for one worker; when CalcularNomina is off, the worker only goes
    ''' through c_NO_CALCULADO_INCAPACITADO. The steps follow the data. Days come before earnings,
    ''' and earnings before the rebuilt totals. The totals come before tax, tax and IMSS before
    ''' alimony, and a second PERC before net pay.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                ) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' DIAS comes first because DVIG is worked days minus DIAS. Absence and disability
                ' captures then subtract from DVIG, so these five steps must keep this order and
                ' come before any earnings.
                c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CLAUSULA_26_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07_PREST_ACUERDO_ART5_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs after p_20_VACACIONES_ because the uncaptured proportional premium is a
                ' percentage of "20".
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIO_PRODUCCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These three steps rebuild PERC, EXEN and the PGR totals from each concept's
                ' Total, Exento and Gravado, replacing the running totals added by the earnings
                ' methods. The tax steps below read PGR1, PGR2 and PGR3.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Applies captures and balances to every deduction before the individual deduction
                ' methods, which then repeat the rule for their own concepts.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' Table "99" selects the monthly computation with month-to-date accumulations; any
                ' other key prices PGR1 directly with that named table.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                Else

                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Needs the final DVIG, DPEND, DIAS and DAUS counts set above.
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_53A_INSCRIPCION_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Runs after p_41_PREMIO_ASISTENCIA_, whose total is this step's default.
                d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_60_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_61_OTRAS_RETENCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_70A_DEDUCCIONES_VARIAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' The last deduction, because it reads the tax and IMSS totals.
                d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' PERC is rebuilt and DEDU summed from the deductions just computed; the net then
                ' goes to CHEQ or TOTA by pay type.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_IETU(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The provisions write only their own concepts, so they do not change the net pay
                ' computed above.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.ProcesarCalculoNomina : " & ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The year-end bonus run prices only "30", rebuilds the totals, and always uses the
    ''' monthly-table tax, whatever Tabla_Ispt holds. When the bonus's Reglamento is 86, its taxable
    ''' part reaches PGR2 through Gravado, and d_51B_REGLAMENTO_86_ taxes it.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                ) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.ProcesarCalculoAguinaldo : " & ex.Message)
            Exit Sub
        End Try
    End Sub


    Public Sub ProcesarCalculoFondoAhorro(
                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                               ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

    End Sub

    ''' <summary>
    ''' The PTU run prices "04", rebuilds PERC and EXEN, applies the special Reglamento 80 tax, then
    ''' builds the totals and net pay. c_PGR1_PERCEPCION_GRAVADA_ is not called, so PGR1 keeps the
    ''' value p_04_CLAUSULA_26_CC_ assigned.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(
                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                               ) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_04_CLAUSULA_26_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51B_REGLAMENTO_86_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.ProcesarCalculoPTU : " & ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The special-period run only rebuilds totals and CHEQ from values already in the collection.
    ''' TOTA is not recomputed, and workers with CalcularNomina off are left unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(
                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                               ) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Exit Sub
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(
                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                               ) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
            Exit Sub
        End Try
    End Sub


    Public Sub ProcesarCalculoEspecial2(
                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
            Exit Sub
        End Try
    End Sub

End Class
