' Calculates one worker's final settlement by filling a shared concept collection, keyed by
' concept code, in one fixed pass driven by ProcesarCalculoFiniquito. The pass counts days first,
' then runs each earning formula, then totals, income tax, deductions and provisions, and last the
' payment totals. Each formula reads totals left by earlier ones, for example PGR1 (taxable base),
' EXEN (exempt sum), DVIG, DNOM and DVAC (days), so moving a call changes results. A concept
' marked Capturado takes its amount from its captured Cap1, Cap2 or Cap3 fields instead of the
' formula. Every method in this class catches its own exceptions and shows a message box, so a
' failing formula leaves its concepts as they stood and the pass goes on.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports Microsoft.VisualBasic.Conversion

Imports LORVAVEX.BLL.Logica


Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Adds the settlement formulas and their driver to CLS_CRYSTAL; the formulas receive the worker,
''' period and concept collections as arguments and keep no state of their own between calls.
''' </summary>
Public Class CLS_CRYSTAL_fin
    Inherits CLS_CRYSTAL
    Dim OPERACION As String

    ''' <summary>
    ''' Computes overtime concepts 10 and 11 and concepts 17 and 18, splitting each into exempt and
    ''' taxable parts under one shared cap. The cap is five minimum wages, doubled when concept 10's
    ''' Cap1 is 9 or more. EX10, EX17 and EX18 take the exempt parts in that order, so 17 and 18
    ''' only get what the earlier ones left of the cap. Taxable remainders are added to PGR1, and
    ''' all three exempt parts are added to EXEN at the end.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Tp As CLS_TRABAJADOR = mTRABAJADOR
                Dim Pr As CLS_PERIODO = mPERIODO
                ' Clears 10, 11 and EX10 before recomputing, because EX10 is read by the caps of
                ' 17 and 18 and added to EXEN at the end even when concept 10 is not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                ' IIf yields 1 when concept 10's Cap1 is below 9 and 2 otherwise; the value
                ' multiplies every Tope below. Example: minimum wage 200 and Cap1 10 gives Tope =
                ' 200 * 5 * 2 = 2000, while Cap1 6 gives 1000.
                Dim TipoTrabajador As Integer = IIf(.Item("10").Cap1 < 9.0, 1, 2)
                If .Item("10").Capturado Then
                    Dim Sm As Double = GetSalarioMinimo_(Tp, Pr)
                    Dim Tope As Double = Sm * 5 * TipoTrabajador
                    ' Amount is the daily wage divided by 8, times 2, times Cap1. Example: daily
                    ' wage 400 and Cap1 6 gives 400 / 8 * 2 * 6 = 600.
                    .Item("10").Total = Tp.SueldoDiario / 8 * 2 * (.Item("10").Cap1)
                    ' A worker whose daily wage is at or below the minimum wage gets the whole
                    ' amount exempt, and nothing is added to PGR1.
                    If Tp.SueldoDiario <= Sm Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half of the amount is exempt while that half
                        ' fits under Tope, and the other half goes to PGR1. Example: total 600 and
                        ' Tope 1000: half is 300, which fits, so EX10 = 300 and PGR1 grows by 300.
                        If .Item("10").Total / 2 <= Tope Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half the amount exceeds Tope, only Tope is exempt and all the
                            ' rest is taxable. Example: total 3000 and Tope 1000: EX10 = 1000 and
                            ' PGR1 grows by 2000.
                            .Item("EX10").Total = Tope
                            .Item("PGR1").Total += .Item("10").Total - Tope
                            .Item("10").Exento = Tope
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Concept 11 uses factor 3 on the hourly amount and is fully taxable: Exento is 0
                ' and the whole total goes into PGR1. Example: wage 400 and Cap1 2 gives 400 / 8 *
                ' 3 * 2 = 300.
                If .Item("11").Capturado Then
                    .Item("11").Total = Tp.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 is the daily wage times 2 times Cap1, with no division by 8. Its
                ' exempt half must fit in what EX10 left of Tope. Example: Tope 1000, EX10 300,
                ' total 1600: 800 + 300 exceeds 1000, so EX17 = 700 and PGR1 grows by 1600 - 700 =
                ' 900.
                If .Item("17").Capturado Then
                    Dim Sm As Double = GetSalarioMinimo_(Tp, Pr)
                    Dim Tope As Double = Sm * 5 * TipoTrabajador
                    .Item("17").Total = Tp.SueldoDiario * 2 * .Item("17").Cap1
                    If Tp.SueldoDiario <= Sm Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        If .Item("17").Total / 2 + .Item("EX10").Total <= Tope Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = Tope - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Tope - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Concept 18 follows the same rule, but the room left under Tope is reduced by
                ' both EX10 and EX17.
                If .Item("18").Capturado Then
                    Dim Sm As Double = GetSalarioMinimo_(Tp, Pr)
                    Dim Tope As Double = Sm * 5 * TipoTrabajador
                    .Item("18").Total = Tp.SueldoDiario * 2 * .Item("18").Cap1
                    If Tp.SueldoDiario <= Sm Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Tope Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Tope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = Tope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' EXEN is accumulated with +=, not assigned, so it keeps whatever earlier steps of
                ' the pass already added to it.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch Ex As Exception
            ' The error is shown and not rethrown, so the pass continues with whatever totals were
            ' written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 19 as days times daily wage times gPARAMS02.PrimaDominical. The day count
    ''' comes from Cap2 when nonzero, otherwise from Cap1. The exempt part is capped at the same
    ''' days times either the daily UMA or the minimum wage, chosen by the concept's Exento_UMA
    ''' flag. The taxable excess is added to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Tp As CLS_TRABAJADORc = mTRABAJADOR
                ' The block runs when either count is nonzero or the concept is captured. A
                ' captured concept with both counts at zero reaches neither inner branch, and its
                ' Total is left unchanged.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' The Cap2 path skips the worker-type, department, position and rest-day
                    ' exclusions that guard the Cap1 path.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * Tp.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Tope As Double = IIf(CBool(.Item("19").Exento_UMA), _
                                                 gPARAMS02.UMA_Diario, _
                                                 gPARAMS02.SalarioMinimoDf)
                        ' Example: 2 days, wage 500 and factor 0.25 give 250. With Tope 200 the
                        ' limit is 400, so all 250 is exempt. With wage 2000 the total is 1000,
                        ' which is over 400: EX19 = 400 and PGR1 grows by 600.
                        If .Item("19").Total > Tope * .Item("19").Cap2 Then
                            .Item("EX19").Total = Tope * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - Tope * .Item("19").Cap2
                            .Item("19").Exento = Tope * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr looks for the trimmed worker type anywhere inside the configured
                        ' exclusion string. On a match, Capturado is cleared and the function
                        ' exits before any total, exempt or PGR1 value is written; the same holds
                        ' for the department and position checks below.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, Tp.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False : Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, Tp.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False : Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, Tp.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False : Exit Function
                        End If

                        ' A worker whose first or second rest day is DOMINGO is excluded in the
                        ' same way, with Capturado cleared and nothing computed.
                        If Tp.Descanso1.Trim = "DOMINGO" Or Tp.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False : Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * Tp.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Tope As Double = IIf(CBool(.Item("19").Exento_UMA), _
                                                 gPARAMS02.UMA_Diario, _
                                                 gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > Tope * .Item("19").Cap1 Then
                            .Item("EX19").Total = Tope * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - Tope * .Item("19").Cap1
                            .Item("19").Exento = Tope * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & Ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Produces concept 20A and stores its day count in DVAC. A captured concept uses Cap1 as days
    ''' times the daily wage, else Cap2 as an amount. When not captured, any ClaveFiniquito other
    ''' than F09 gets days proportional to the time since the last anniversary, and F09 gets
    ''' difference days read from FactoresDiferentes. At the end, concept 21's Cap1 is seeded with
    ''' the same day count so the vacation-premium step can use it.
    ''' </summary>
    Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO)
        Dim Tp As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                Dim Dias As Integer, _
                Monto As Double, _
                DVacacion As Double, _
                DiasVacaciones As Double

                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * Tp.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else : .Item("20A").Total = 0
                    End If

                    ' Captured amounts are fully taxable and are added to PGR1.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf Trim(mFINIQUITO.ClaveFiniquito) <> "F09" Then
                    ''VACACIONES PROPORCION NORMAL
                    Dim DiasTrabajados As Double = 0
                    Dim UltimoAniversario As Date
                    ' fnUltimoAniversario gives an anniversary of the hire date. If the leave date
                    ' falls before it, stepping back one year makes the counted span start at the
                    ' anniversary before the leave date.
                    UltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < UltimoAniversario Then
                        UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario)
                    End If
                    ' The count includes both ends, so leaving on the anniversary itself counts 1
                    ' day.
                    Dias = DateDiff(DateInterval.Day, _
                                    UltimoAniversario, _
                                    mFINIQUITO.FechaBaja) + 1

                    ' Vacation entitlement accrues evenly over 365 days. Example: 12 entitled days
                    ' and 146 counted days give 12 / 365 * 146 = 4.8 days, and Monto is 4.8 times
                    ' the daily wage. DiasTrabajados starts the sum at 0.
                    DVacacion = Tp.PrestacionVacaciones / 365
                    DiasVacaciones = DiasTrabajados
                    DiasVacaciones += DVacacion * Dias
                    Monto = (DiasVacaciones) * Tp.SueldoDiario
                    Dim Monto20A As Double = .Item("20A").Total
                    Dim Prima20A As Double = (Tp.PrestacionPrimaVacacional / 100)
                    .Item("20A").Cap1 = DiasVacaciones
                    .Item("20A").Total = Monto
                    .Item("PGR1").Total += Monto
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ' Clears concept 21's Cap1 and Capturado so that the seeding after the
                    ' branches copies this day count into it, unless Cap3 is set.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                ElseIf Trim(mFINIQUITO.ClaveFiniquito) = "F09" Then
                    '03-11-2020
                    'Si el finiquito es por Extra-Ordinario
                    Dim AntigUltimosAnios As Integer = DateDiff(DateInterval.Day, _
                                                                mFINIQUITO.FechaIngreso, _
                                                                mFINIQUITO.FechaBaja) + 1
                    ' Integer division gives completed years, and anything under one year counts
                    ' as 1. Example: 800 days gives 2 and 200 days gives 1. The year count selects
                    ' the FactoresDiferentes row for the company together with "SAE" and "SA".
                    AntigUltimosAnios = AntigUltimosAnios \ 365
                    AntigUltimosAnios = Math.Truncate(AntigUltimosAnios)
                    AntigUltimosAnios = IIf(AntigUltimosAnios <= 0, 1, AntigUltimosAnios)
                    Dim DiasDiferencia As Double = 0
                    Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, _
                                                                        "SAE", "SA", _
                                                                        AntigUltimosAnios)
                    If Not dt Is Nothing Then
                        ' Only the first row is read, and a null VACACIONES_DIF gives 0 days.
                        Dim dr As DataRow = dt.Rows(0)
                        DiasDiferencia = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)
                    End If

                    ' On the F09 path, Total is set from the difference days, but unlike the other
                    ' two paths nothing is added to PGR1.
                    .Item("20A").Cap1 = DiasDiferencia
                    .Item("20A").Total = DiasDiferencia * Tp.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                ' DVAC receives the vacation days whichever path ran; p_45A_ComplementoVales_FIN_
                ' adds DVAC into its day count.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 is seeded only when it has no Cap3, no Cap1 and is not captured.
                ' Seeding also marks it captured, which sends p_21_PRIMA_VACACIONAL_FIN_ to its
                ' captured branch.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            Catch Ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & Ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Picks one of two vacation-premium formulas. When concept 21 is captured or has Cap3, Cap2 is
    ''' first set to the worker's f_pvaca and the captured formula runs; otherwise the proportional
    ''' one runs. Because p_20A_VacacionesProporcion normally marks 21 as captured, it has to run
    ''' before this method.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Tp As CLS_TRABAJADORc = mTRABAJADOR
                Dim Pr As CLS_PERIODO = mPERIODO
                Dim ta As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = Tp.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(Tp, Pr, mCONCEPTOS, ta)
                Else : p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Tp, Pr, mCONCEPTOS, ta)
                End If

            End With

        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30. A captured concept uses Cap1, else Cap2, as an amount. When not
    ''' captured, keys other than F09 get a share of PrestacionAguinaldo days based on the days in
    ''' the leave year minus absences, and F09 gets difference days. Then the amount is split
    ''' against a yearly exemption of 30 minimum wages, less what EX30 has already accumulated this
    ''' year. No part is added to PGR1 in this method.
    ''' </summary>
    Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Dim Tp As CLS_TRABAJADOR = mTRABAJADOR
            Try
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else : .Item("30").Total = 0
                    End If
                Else

                    If Trim(mFINIQUITO.ClaveFiniquito) <> "F09" Then
                        Dim FechaInicialAguinaldo As Date
                        ' The year comes from the leave date. Day and month are both 1, so the
                        ' string converts the same under day-first and month-first cultures.
                        FechaInicialAguinaldo = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        ' The count starts at the later of 1 January of the leave year and the
                        ' hire date.
                        If mFINIQUITO.FechaIngreso >= FechaInicialAguinaldo Then
                            FechaInicialAguinaldo = mFINIQUITO.FechaIngreso
                        End If
                        Dim dtAusentimos As DataTable = Tp.GetAusentismos()
                        Dim DiasAusentimos As Integer = 0
                        If Not dtAusentimos Is Nothing Then
                            ' The DataTable filter compares fecha_ausentismo with #-delimited
                            ' month/day/year literals. Only absence types F, P, X and S reduce the
                            ' day count.
                            Dim Clausula As String = "(fecha_ausentismo>=#" & Format(FechaInicialAguinaldo, "MM/dd/yyyy") & "#) AND " _
                       & "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " _
                       & "(tipo_ausentismo IN ('F','P','X','S'))"
                            DiasAusentimos = dtAusentimos.Select(Clausula).Length
                        End If

                        ' Absences are subtracted before the inclusive +1. Example: 1 January to
                        ' 31 March in a non-leap year is 89 + 1 = 90 days. A leave date before the
                        ' start date forces 0.
                        Dim Dias As Integer = DateDiff(DateInterval.Day, FechaInicialAguinaldo, mFINIQUITO.FechaBaja)
                        Dias = Dias - DiasAusentimos
                        If mFINIQUITO.FechaBaja >= FechaInicialAguinaldo Then
                            Dias = Dias + 1
                        Else
                            Dias = 0
                        End If

                        ' Example: 15 aguinaldo days, 90 days and wage 300 give 15 / 365 * 90 ≈
                        ' 3.699 days, so Monto ≈ 1109.59. Cap1 keeps the fractional day count.
                        Dim DAguinaldo = Tp.PrestacionAguinaldo / 365
                        Dim Monto = (DAguinaldo * Dias) * Tp.SueldoDiario
                        .Item("30").Cap1 = (DAguinaldo * Dias)
                        .Item("30").Total = Monto
                        '> Nuevo requerimiento - Se paga usando el CONCEPTO 30 - 05-11-2020 
                    ElseIf Trim(mFINIQUITO.ClaveFiniquito) = "F09" Then
                        '03-11-2020
                        'Si el finiquito es por Extra-Ordinario
                        Dim AntigUltimosAnios As Integer = DateDiff(DateInterval.Day, _
                                                                    mFINIQUITO.FechaIngreso, _
                                                                    mFINIQUITO.FechaBaja) + 1
                        ' Completed years, with under one year counted as 1, select the
                        ' FactoresDiferentes row, the same way as for vacations.
                        AntigUltimosAnios = AntigUltimosAnios \ 365
                        AntigUltimosAnios = Math.Truncate(AntigUltimosAnios)
                        AntigUltimosAnios = IIf(AntigUltimosAnios <= 0, 1, AntigUltimosAnios)
                        ' DiasDiferencia is an Integer here, so a fractional AGUINALDO_DIF is
                        ' rounded on assignment, unlike the Double used in the vacation formula.
                        Dim DiasDiferencia As Integer = 0
                        Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, _
                                                                            "SAE", "SA", _
                                                                            AntigUltimosAnios)
                        If Not dt Is Nothing Then
                            Dim dr As DataRow = dt.Rows(0)
                            DiasDiferencia = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiasDiferencia
                        .Item("30").Total = DiasDiferencia * Tp.SueldoDiario

                    End If
                End If

                ''FORMULA CALCULO AGUINALDO
                Dim Tope As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                ' Remaining yearly exemption, floored at 0. Example: minimum wage 200 gives 6000;
                ' with 2500 already in EX30 the Tope is 3500, so a total of 5000 gives EX30 = 3500
                ' and Gravado = 1500.
                Tope = Tope - mANUALES.Item("EX30").AcumuladoAnual
                Tope = IIf(Tope < 0, 0, Tope)
                If .Item("30").Total > Tope And Tope > 0 Then
                    .Item("EX30").Total = Tope
                    .Item("30").Exento = Tope
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= Tope And Tope > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf Tope = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            Catch Ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & Ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Computes concept 32 in three modes and leaves its exempt split to later steps. For keys
    ''' other than F05, a captured concept uses Cap1 as days times the daily wage, else Cap2 or Cap3
    ''' as an amount. Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias or AntiguedadDias sets Cap1 as days and Total. For F05 the same priority
    ''' runs with Cap3 as the daily wage, whether or not the concept is captured.
    ''' </summary>
    Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim cpto As CLS_CONCEPTO = mCONCEPTOS.Item("32")

            If cpto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If cpto.Cap1 <> 0 Then
                    cpto.Total = cpto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf cpto.Cap2 <> 0 Then
                    cpto.Total = cpto.Cap2
                ElseIf cpto.Cap3 <> 0 Then
                    cpto.Total = cpto.Cap3
                Else : cpto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ''FORMULA CALCULO INDEMNIZACION    
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is worked back from the amount. Example: 45000 / 500 = 90 days.
                        cpto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        cpto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months at 500 gives Cap1 = 90
                        ' and Total = 45000.
                        cpto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        cpto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        cpto.Cap1 = mFINIQUITO.IndeminizacionDias
                        cpto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        cpto.Cap1 = mFINIQUITO.AntiguedadDias
                        cpto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ''FORMULA CALCULO INDEMNIZACION FINIQUITO REDONDO    
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' On this path Cap3 serves as both divisor and multiplier, so it must
                        ' already hold the daily figure before this method runs.
                        cpto.Cap1 = mFINIQUITO.AntiguedadMonto / cpto.Cap3
                        cpto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        cpto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        cpto.Total = mFINIQUITO.IndemnizacionMeses * 30 * cpto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        cpto.Cap1 = mFINIQUITO.IndeminizacionDias
                        cpto.Total = mFINIQUITO.IndeminizacionDias * cpto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        cpto.Cap1 = mFINIQUITO.AntiguedadDias
                        cpto.Total = mFINIQUITO.AntiguedadDias * cpto.Cap3
                    End If
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 32A from captured Cap1 or Cap2, or, when the worker's Antiguedad is at
    ''' least 15, from AntiguedadDias. Whatever Total results is then added to PGR3 and marked fully
    ''' taxable, including a Total left from before when neither branch ran.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Tope As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else : mCONCEPTOS.Item("32A").Total = 0
                    End If
                ElseIf mTRABAJADOR.Antiguedad >= 15 Then

                    Dim Dias As Double
                    Dias = mFINIQUITO.AntiguedadDias
                    Dias = Dias / 365
                    ' Years of service are rounded up when their fraction is at least 0.49, and
                    ' otherwise kept fractional. Example: 1000 days is 2.74 years, which becomes
                    ' 3; 900 days is 2.466 years, which stays 2.466.
                    If Dias - Decimal.Truncate(Dias) >= 0.49 Then
                        Dias = Decimal.Truncate(Dias) + 1
                    Else
                        Dias = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 is those years multiplied by Antiguedad * 365, and Total is that Cap1
                    ' times the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 32B gets a Total, copied from Cap1. No exempt split and no PGR accumulation
    ''' happen in this method.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 33 with a daily wage capped at twice SalarioMinimoZona. A captured Cap1 is
    ''' days times the capped wage, and Cap2 is an amount. Otherwise, when Antiguedad is at least
    ''' 15, Total = capped wage * PrimaAntiguedad * years. Example: zone minimum 250 and wage 800
    ''' cap at 500; with PrimaAntiguedad 12 and 7.6 years rounded to 8, Total = 500 * 12 * 8 =
    ''' 48000.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Tope As Double = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > Tope * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Tope * 2)
                    Else : mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else : mCONCEPTOS.Item("33").Total = 0
                End If
            ElseIf mTRABAJADOR.Antiguedad >= 15 Then
                Dim ant As Double = mFINIQUITO.Antiguedad
                ' Unlike p_32A, a fraction below 0.49 is truncated here. Example: 7.3 years counts
                ' as 7.
                If ant - Decimal.Truncate(ant) >= 0.49 Then
                    ant = Decimal.Truncate(ant) + 1
                Else : ant = Decimal.Truncate(ant)
                End If
                If mTRABAJADOR.SueldoDiario > Tope * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = Tope * 2 * mFINIQUITO.PrimaAntiguedad * ant
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ant
                End If

            End If
        Catch Ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as its Total. In every case, whatever Total 40B holds at this
    ''' point is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41A takes Cap2 when nonzero, else Cap1, and 53E mirrors that Total. The current
    ''' 41A Total is then added to PGR1 as fully taxable, even when the concept is not captured.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION, _
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else : .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C is Cap1 times the daily wage. The same amount replaces concept 40B's Total
    ''' and marks it fully taxable. Only 41C's own Total is added to PGR1 here.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim tp As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * tp.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 is entirely exempt. A captured concept takes the first nonzero of Cap1, Cap2 and
    ''' Cap3. Otherwise it takes balance 54 plus concept 42's current Total. EX44 is assigned here,
    ''' while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this method must run first or the
    ''' other part is overwritten.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                                   mPERIODO As CLS_PERIODO, _
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                'SI EL CONCEPTO ESTA CAPTURADO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Example: balance 3000 and concept 42 total 250 give a Total and Exento
                        ' of 3250. When no balance 54 exists, concept 42 is added to whatever
                        ' Total and Exento already hold.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44 for concept 44A and balance 54A, but adds its exempt amount to EX44 instead of
    ''' assigning it.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                'SI EL CONCEPTO ESTA CAPTURADO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from a day count, a cap proportional to those days, and an amount that
    ''' is either captured or wage * days * a rate chosen by the worker type's first letter. The
    ''' exempt part goes to EX49 and EXEN, and the rest of the Total goes to PGR1.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, _
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Tp As CLS_TRABAJADORc = mTRABAJADOR
            Dim Pr As CLS_PERIODO = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim TpAnt As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior( _
                                            Tp.Clave.Trim, Pr.Ejercicio, Pr.MesAcumula)
            Dim TpAct As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual( _
                                            Tp.Clave.Trim, Pr.Ejercicio, Pr.MesAcumula)

            ''''<DIAS TRABAAJADOS VIG o NON
            Dim DVIGORNOM As Integer
            ' DNOM is used whenever it is nonzero, and DVIG only when DNOM is 0. With both at
            ' zero, DVIGORNOM stays 0. Assigning to an Integer rounds fractional totals.
            If c.Item("DVIG").Total <> 0 And c.Item("DNOM").Total = 0 Then
                DVIGORNOM = c.Item("DVIG").Total
            ElseIf c.Item("DVIG").Total = 0 And c.Item("DNOM").Total <> 0 Then
                DVIGORNOM = c.Item("DNOM").Total
            ElseIf c.Item("DVIG").Total <> 0 And c.Item("DNOM").Total <> 0 Then
                DVIGORNOM = c.Item("DNOM").Total
            End If

            ''''DIAS TRABAJADOS INCLUYENDO SEPT.Y PENDIENTES'''''
            DVIGORNOM = DVIGORNOM + c.Item("SEPD").Total + c.Item("DPEND").Total

            ' The cap works out to the zone minimum per counted day. Example: 250 * 30 / 30 * 12
            ' days = 3000.
            Dim Tope As Double = gPARAMS02.SalarioMinimoZona * 30
            Tope = Tope / 30 * DVIGORNOM
            Dim Monto As Double = 0
            c.Item("45").Total = Monto
            If c.Item("45").Capturado Then
                Monto = c.Item("45").Cap1
                Monto = c.Item("45").Cap2
            Else
                Dim TipoSalario As Double
                ' Worker types starting with S use ValesDespensaSp, and all others use
                ' ValesDespensaCp. Example: wage 400, 12 days and rate 0.1 give 480.
                If Mid(Tp.TipoTrabajador.Trim, 1, 1) = "S" Then
                    TipoSalario = gPARAMS02.ValesDespensaSp
                Else : TipoSalario = gPARAMS02.ValesDespensaCp
                End If
                Monto = Tp.SueldoDiario * DVIGORNOM * TipoSalario
            End If
            c.Item("45").Total = Monto

            ' The cap and the exempt split run only for a nonzero amount with no Cap2. Otherwise
            ' 45 keeps its full Total, and nothing is added to EX49, EXEN or PGR1.
            If Monto <> 0 And c.Item("45").Cap2 = 0 Then

                'Evaluando que no rebase el cap.mensual
                If Tope > 0 Then
                    ' Monto is cut to Tope when this amount plus the month's accumulated 45 would
                    ' exceed Tope.
                    If Monto + a.Item("45").AcumuladoMensual > Tope Then
                        Monto = Tope
                    End If
                End If

                ' Rounds Monto to a whole number; a fraction of exactly .5 goes down.
                If Monto - Decimal.Truncate(Monto) > 0.5 Then
                    Monto = Decimal.Truncate(Monto) + 1
                Else : Monto = Decimal.Truncate(Monto)
                End If


                Dim ImportePorAplicar As Double
                ' The exempt part is the whole Total when, together with the month's accumulation,
                ' it fits under Tope; otherwise it is Tope. Example: Total 480, 1000 accumulated
                ' and Tope 3000 make all 480 exempt, so nothing goes to PGR1.
                ImportePorAplicar = IIf(c.Item("45").Total + a.Item("45").AcumuladoMensual <= Tope, _
                                        c.Item("45").Total, _
                                        Tope)

                c.Item("EX49").Total = ImportePorAplicar

                ' EXEN gains the exempt part recorded in EX49, and PGR1 then takes the Total minus
                ' that exempt part.
                c.Item("EXEN").Total += c.Item("EX49").Total

                '02-07-2020: Se remueve el exento del PGR1
                c.Item("PGR1").Total += c.Item("45").Total - c.Item("EX49").Total

                c.Item("45").Exento = ImportePorAplicar
                c.Item("45").Gravado = c.Item("45").Total - c.Item("45").Exento
            End If


        Catch Ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A. The day count is the current DVIG + DVAC + SEPD + DPEND - DAUS + DIASO
    ''' plus the month's accumulated values of the same concepts. A captured concept uses Cap2 as an
    ''' amount, or else prorates Cap1 by company and branch rules and then tops it up to Cap1 minus
    ''' what was paid this month. When not captured, only company 006 category C gets an amount. The
    ''' result is fully taxable and goes into PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION, _
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Tp As CLS_TRABAJADORc = mTRABAJADOR
                Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Pr As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0
                Tp.LoadKardexBasico()
                ' Days in the month of the period's start date are the divisor for categories
                ' other than C, which divide by 30. Example: Cap1 900 over 14 days in a 28-day
                ' month gives 450, or 900 / 30 * 14 = 420 for category C.
                Dim DiasDelMes As Double = Date.DaysInMonth(Year(Pr.FechaInicial), _
                                                            Month(Pr.FechaInicial))

                Dim DiasSueldo As Double = .Item("DVIG").Total + .Item("DVAC").Total + _
                                           .Item("SEPD").Total + .Item("DPEND").Total - _
                                           .Item("DAUS").Total + .Item("DIASO").Total

                Dim DiasSueldoProporVaca As Double = a.Item("DVIG").AcumuladoMensual + _
                                                     a.Item("DVAC").AcumuladoMensual + _
                                                     a.Item("SEPD").AcumuladoMensual + _
                                                     a.Item("DPEND").AcumuladoMensual
                DiasSueldoProporVaca = DiasSueldoProporVaca - a.Item("DAUS").AcumuladoMensual
                DiasSueldoProporVaca = DiasSueldoProporVaca + a.Item("DIASO").AcumuladoMensual

                Dim DiasSueldoTotal As Double = DiasSueldo + DiasSueldoProporVaca
                Dim Tope As Double = CDbl(GetSalarioMinimo_(Tp, Pr)) * 30
                Tope = Math.Round(Tope, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Companies 001 and 004, companies 002 and 003, and branches 005 and 012
                        ' of company 005 (only when Pr.IsMesFin) share this proration. Company 006
                        ' prorates only category S. Any other combination leaves Total at the 0 it
                        ' was reset to.
                        If Tp.ClaveCompania.Trim = "001" Or Tp.ClaveCompania.Trim = "004" Then
                            If Tp.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasSueldoTotal
                            Else : .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasSueldoTotal
                            End If
                        End If

                        If Tp.ClaveCompania.Trim = "005" And Pr.IsMesFin And Tp.ClaveSucursal.Trim = "005" Then
                            If Tp.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasSueldoTotal
                            Else : .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasSueldoTotal
                            End If
                        End If
                        If Tp.ClaveCompania.Trim = "005" And Pr.IsMesFin And Tp.ClaveSucursal.Trim = "012" Then
                            If Tp.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasSueldoTotal
                            Else : .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasSueldoTotal
                            End If
                        End If

                        If Tp.ClaveCompania.Trim = "002" Or Tp.ClaveCompania.Trim = "003" Then
                            If Tp.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasSueldoTotal
                            Else : .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasSueldoTotal
                            End If
                        End If
                        If Tp.ClaveCompania.Trim = "006" Then
                            If Tp.CategoriaFactor.Trim = "S" Then
                                .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasSueldoTotal
                            End If
                        End If

                        'VERIFICANDO SI SE ACUMULA SOBRE EL PREMIO
                        If .Item("45A").Total > 0 Then
                            ' When a prorated amount exists and less than Cap1 has been paid this
                            ' month, Total becomes the unpaid rest whatever the prorated value
                            ' was. Example: Cap1 1000 and 600 accumulated give 400. If Cap1 has
                            ' already been reached, the prorated value stays.
                            If a.Item("45A").AcumuladoMensual < .Item("45A").Cap1 Then
                                .Item("45A").Total = .Item("45A").Cap1 - a.Item("45A").AcumuladoMensual
                            End If
                        End If

                    End If

                Else

                    If Tp.ClaveCompania.Trim = "006" Then
                        If Tp.CategoriaFactor.Trim = "C" Then
                            ' Example: wage 400 over 14 days gives 400 * 0.1 * 14 = 560. With
                            ' minimum wage 200 the rounded Tope is 6000, so the cap does not
                            ' apply.
                            .Item("45A").Total = Tp.SueldoDiario * 0.1 * DiasSueldoTotal
                            If .Item("45A").Total > Tope Then .Item("45A").Total = Tope
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 49Y takes the first nonzero of Cap1, Cap2 and Cap3; otherwise it takes balance
    ''' 64's Saldo when that balance exists. With neither, Total is left untouched.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")

                'SI EL CONCEPTO ESTA CAPTURADO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                ElseIf mSALDOS.Item("64") Is Nothing = False Then
                    .Total = mSALDOS.Item("64").Saldo
                End If

            End With
        Catch Ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 49Z gets a Total, the first nonzero of its Cap fields; an uncaptured 49Z
    ''' keeps whatever it already had.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")

                'SI EL CONCEPTO ESTA CAPTURADO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                End If

            End With
        Catch Ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the income tax for the pass. The base is PGR1 plus the month's accumulated PGR1, or
    ''' a captured PGR1 Cap1 alone. IMP1 comes from table 113 as (base - lower limit) * excess% +
    ''' fixed fee, minus tax already charged this month, and CRED is table 115's fixed fee minus the
    ''' month's credit. Concept 51 receives the positive difference. A captured 51 or 51A overrides
    ''' the result, and 51A wins when both are captured.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Tp As CLS_TRABAJADORc
        Try
            Tp = mTRABAJADOR
            With mCONCEPTOS
                Dim Ped As CLS_PERIODO = mPERIODO
                Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim BaseGravada As Double


                ' A captured PGR1 replaces the base outright, without the month's accumulation.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseGravada = .Item("PGR1").Total
                Else
                    BaseGravada = .Item("PGR1").Total + a.Item("PGR1").AcumuladoMensual
                End If

                'LA TABLA PARA NOMINA MENSUAL
                Dim tbISPTm As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravada)
                Dim tbISPTsdS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravada)

                Dim tbSUBII As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravada)


                Dim tbLimiteInf As Double
                Dim tbCuotaFija As Double
                Dim tbPorcentaje As Double
                Dim tbIMPORTE As Double
                Dim Cred As Double


                ''' I M P U E S T O  S O B R E  L A  R E N T A
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    tbLimiteInf = tbISPTm.LimiteInferior
                    tbCuotaFija = tbISPTm.CuotaFija
                    tbPorcentaje = tbISPTm.Excedente / 100
                    ' Example: base 12000, lower limit 10000, 20% and fee 1000 give 1400; with 600
                    ' already charged this month, IMP1 = 800.
                    tbIMPORTE = (BaseGravada - tbLimiteInf) * tbPorcentaje + tbCuotaFija
                    .Item("IMP1").Total = tbIMPORTE - a.Item("IMP1").AcumuladoMensual

                End If

                ''' I M P O R T E  A   C O M P E N S A R
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    Cred = tbSUBII.CuotaFija
                    .Item("CRED").Total = Cred - a.Item("CRED").AcumuladoMensual
                End If
                Dim Impuesto51 As Double
                '      51 = 1 - 50
                Impuesto51 = .Item("IMP1").Total - .Item("CRED").Total

                ' Example: IMP1 800 and CRED 300 give 51 = 500. When the credit is at least the
                ' tax, 51 is 0 and CRED is set to IMP1, so the two cancel out.
                If Impuesto51 > 0 Then
                    .Item("51").Total = Impuesto51
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If


            End With
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & Tp.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 mirrors earning 45's Total unless it is captured, or 0 when 45 is negative, so
    ''' it has to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else : .Item("53").Total = .Item("45").Total

                End If

            End With
        Catch Ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 54B takes the first nonzero of its Cap fields. Otherwise, when balance 54 exists,
    ''' Total = balance 54 + balance 54A (0 if absent) + twice concept 42's Total - the year's
    ''' accumulated 54B. Example: 3000 + 3000 + 2 * 250 - 1000 = 5500.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim MontoAcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")

                'SI EL CONCEPTO ESTA CAPTURADO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                ElseIf mSALDOS.Item("54") Is Nothing = False Then
                    .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + mCONCEPTOS.Item("42").Total * 2 - MontoAcumuladoAnual
                End If

            End With
        Catch Ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58 is reset, then set from Cap1 when captured, or by company rules when DVIG is
    ''' nonzero. With DVIG at 0 and no capture it stays 0.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim tp As CLS_TRABAJADORc = mTRABAJADOR
                Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim v As Double = gPARAMS02.SalarioMinimoZona

                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1

                ElseIf .Item("DVIG").Total <> 0 Then

                    ' And binds tighter than Or, so the test reads: category S, a nonzero
                    ' CuotaSindicalMonto and a company outside 001, 002, 003, 004, 006, 012 and
                    ' 009; or company 005 with a branch other than 005. The second group ignores
                    ' both the category and the configured amount.
                    If tp.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                    And tp.ClaveCompania.Trim <> "001" And tp.ClaveCompania.Trim <> "002" And _
                    tp.ClaveCompania.Trim <> "003" And tp.ClaveCompania.Trim <> "004" And _
                    tp.ClaveCompania.Trim <> "006" And _
                    tp.ClaveCompania.Trim <> "012" And tp.ClaveCompania.Trim <> "009" _
                    Or _
                    tp.ClaveCompania.Trim = "005" And tp.ClaveSucursal.Trim <> "005" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else


                        ' Fallback for category S: company 003 pays 3% of the wage per DNOM day
                        ' (400 * 0.03 * 15 = 180). Company 009 with DNOM days pays twice the
                        ' configured amount minus the month's accumulated 58A.
                        If tp.CategoriaFactor.Trim = "S" Then
                            If tp.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = tp.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If

                            If tp.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - a.Item("58A").AcumuladoMensual
                            End If

                        End If
                    End If
                End If


            End With
        Catch Ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & Ex.Message)
        End Try


    End Function

    'Seguro de Vida-DE CROC
    Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Tp As CLS_TRABAJADORc = mTRABAJADOR

                ' Applies only to companies 009 and 012, category S, with at least one DNOM day.
                ' An uncaptured 58A tops the month up to 69. Example: 40 accumulated gives 29; at
                ' 69 or more, Total is left untouched.
                If Tp.ClaveCompania.Trim = "009" Or Tp.ClaveCompania.Trim = "012" Then
                    If Tp.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then

                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            'FECHA: 10-07-2020

                            If a.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - a.Item("58A").AcumuladoMensual
                            End If
                        End If

                    End If
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & Ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Tp As CLS_TRABAJADORc = mTRABAJADOR


                ' Same rule as 58A with a monthly ceiling of 5. Example: 2 accumulated gives 3.
                If Tp.ClaveCompania.Trim = "009" Or Tp.ClaveCompania.Trim = "012" Then
                    If Tp.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then

                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            'FECHA: 10-07-2020

                            If a.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - a.Item("58B").AcumuladoMensual
                            End If
                        End If

                    End If
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 99 gets a Total, copied from Cap1.
    ''' </summary>
    Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is the captured Cap1, or the worker's DiasTrabajados minus DVAC. With PagoConfianza on,
    ''' a worker whose type is not SA, in a month-end period of 15 or more days with over 15 worked
    ''' days, is limited to 15 - DVAC. Example: 20 worked, 3 DVAC and a 16-day month-end period give
    ''' 12. Negative results are floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    mSALDOS As CLS_SALDOS_COLLECTION, _
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Tp As CLS_TRABAJADORc
        Try
            Tp = mTRABAJADOR
            Dim Ped As CLS_PERIODO = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("DVIG").Cap1 <> 0 Or c.Item("DVIG").Capturado Then
                c.Item("DVIG").Total = c.Item("DVIG").Cap1

            ElseIf gPARAMS02.PagoConfianza Then
                If Tp.TipoTrabajador.Trim <> "SA" And Ped.IsMesFin Then
                    If Ped.Dias >= 15 And Tp.DiasTrabajados > 15 Then
                        c.Item("DVIG").Total = 15 - c.Item("DVAC").Total
                    Else
                        c.Item("DVIG").Total = Tp.DiasTrabajados - c.Item("DVAC").Total
                    End If
                Else : c.Item("DVIG").Total = Tp.DiasTrabajados - c.Item("DVAC").Total
                End If
            Else : c.Item("DVIG").Total = Tp.DiasTrabajados - c.Item("DVAC").Total
            End If


            If c.Item("DVIG").Total < 0 Then
                c.Item("DVIG").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Tp.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates, stores the
    ''' count in DAUS and subtracts it from DVIG, flooring DVIG at 0. It needs DVIG already set, and
    ''' each call subtracts again.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim tp As CLS_TRABAJADORc = mTRABAJADOR
                Dim p As CLS_PERIODO = mPERIODO
                Dim MesAnterior As Integer = CInt(p.FechaCorteFinal.Month.ToString) - 1
                Dim AnioMesAnterior As Integer = CInt(p.FechaCorteFinal.Year.ToString)
                If MesAnterior <= 0 Then
                    MesAnterior = 12
                    AnioMesAnterior = AnioMesAnterior - 1
                End If
                Dim FechaInicialMesAnterior As Date = New Date(AnioMesAnterior, MesAnterior, 23)
                Dim FechaFinalMesAnterior As Date = New Date(p.FechaCorteFinal.Year, p.FechaCorteFinal.Month, 22)

                Dim DiasAusentimos As Integer = 0
                Dim dtAusentimos As DataTable = tp.GetAusentismos()

                If Not dtAusentimos Is Nothing Then
                    Dim Clausula As String = "(fecha_ausentismo>=#" & Format(p.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " _
                & "(fecha_ausentismo<=#" & Format(p.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " _
                & "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    DiasAusentimos = dtAusentimos.Select(Clausula).Length
                End If

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = DiasAusentimos
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net total is PERC - DEDU rounded to a whole number. The difference goes to REDO and is
    ''' added to DEDU, so PERC - DEDU then equals the rounded net. Example: 5432.60 gives TOTA 5433,
    ''' REDO -0.40, and DEDU lowered by 0.40. Math.Round sends .5 to the even integer, so 100.5
    ''' becomes 100.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim Entero = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo As Double = .Item("TOTA").Total - Entero
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo

                '14-03-2012
                'Cambiar el total de nomina (TOTA) a su entero
                .Item("TOTA").Total = Entero
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch Ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & Ex.Message)
        End Try

    End Function

    Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to EXENTOS_INDEMNIZACION_G_ with the same arguments, adding only its own
            ' error message.
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & Ex.Message)
        End Try
    End Function


#Region "CALCULO FINIQUITO"
    ''' <summary>
    ''' Runs the whole settlement in order: day counters, earnings, the PERC, EXEN and PGR1 totals
    ''' with balance deductions, income tax, other deductions, provisions, then the final PERC, DEDU
    ''' and payment totals. The order carries data: earnings read DVIG, DNOM and DVAC, tax reads
    ''' PGR1, d_53 reads concept 45, and p_21 relies on p_20A having seeded concept 21. LiqPrestamos
    ''' is passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mFINIQUITO As CLS_FINIQUITO, _
                                           LiqPrestamos As Boolean)

        Try
            '1ER.PASO-VARIABLES QUE AFECTAN EL IMPOSITBLE (DIAS TRABAJADOS)
            '''''''''''''''CONCEPTOS DAUS
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '''''''''''''''CONCEPTOS quitar DAUS
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'SOLO CATEGORIA SEMANAL,se calcula septimo dia por vigencia Abr-2015
            Dim Semanal As Boolean = mPERIODO.Categoria.Trim = "SEMANAL"
            ' Seventh-day days are computed only for SEMANAL periods whose TipoNomina is not 6.
            If Semanal And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '2DO. PASO  - PERCEPCIONES DE FINIQUITO
            '''''CONCEPTOS _PERC_
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after p_20_VACACIONES_ and before p_21_PRIMA_VACACIONAL_FIN_, which reads the
            ' concept 21 values seeded here.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '#PUNTO 1: PRIMA VACACIONAL SOBRE: PROPORCIONAL, EJERCICIO ANTERIOR Y LABORADO
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Reads the year's EX30 accumulation from mANUALES to know how much aguinaldo
            ' exemption remains.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'FIN INDEMNIZACION 20DIAS
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs once concepts 32, 32A, 32B and 33 all hold their totals for this pass.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C follows p_40B, so a captured 41C replaces 40B's Total after p_40B has already
            ' added the earlier 40B Total to PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42_FondoAhorro receives the "F" flag, as fnAplicaSaldoSyDeducciones does below.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'este debe ir antes de verificar PR y despues de obtener (PGR1 y PGR2)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NUEVO 12-02-20
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' These totals are computed here so that the tax step sees a complete PGR1; PERC is
            ' computed again at the end, after deductions and provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'CALCULO POR PERIODOS (ISPT)

            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                ' With tax table 99, ISPTProyectaPeriodo picks the method: values 1 and 3 both use
                ' this class's d_51_ISPT_ProyectaSUBSMen_FIN, 2 uses d_51_ISPT_Proyecta, and any
                ' other value computes no tax in this step.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1 : d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 : d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
            Else
                d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The credit deduction here and the housing deduction below run only when the worker
            ' has positive DVIG.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, _
                                      mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''''''''''''''''''''''''DESCUENTOS'''''''''''''''''''''''''''''
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            ''Código posterior al retiro de la exoneración para corregir los CHEQUES
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' PERC and DEDU are recomputed after all deductions and provisions, so the payment and
            ' percentage steps use final totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Ex As Exception

            ' An error escaping any step stops the remaining steps; the concepts keep the values
            ' set up to that point and only a message is shown.
            MessageBox.Show("ProcesarCalculoFiniquito : " & Ex.Message)
        End Try

    End Sub

#End Region

End Class
