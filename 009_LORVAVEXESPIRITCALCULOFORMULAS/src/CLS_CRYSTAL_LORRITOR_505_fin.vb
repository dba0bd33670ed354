' Computes the settlement payroll for one worker by filling a shared collection of concepts keyed
' by short codes, where each concept carries captured inputs (Cap1, Cap2, Cap3, Capturado) and
' results (Total, Exento, Gravado). Each method either takes a captured value or derives one from
' the worker, period and settlement objects, global parameters in gPARAMS02 and global tables,
' then splits it into exempt and taxable parts, mirroring exempt amounts into EX-prefixed concepts
' and adding taxable amounts into PGR1. ProcesarCalculoFiniquito fixes the order: day counts, then
' perceptions, indemnization exemptions, perception totals, deductions, provisions and final
' totals. The order matters because later methods read Totals written earlier. Most methods catch
' their own errors and show a message box, leaving whatever they had already written, so the run
' goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_METODOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Data.OleDb

''' <summary>
''' Settlement calculations that run on the same collections as regular payroll. Each method mutates
''' the concept objects it is given in place and returns no value. Callers rely on those side
''' effects, not on the Function results.
''' </summary>
Public Class CLS_CRYSTAL_LORRITOR_505_fin
    Inherits CLS_CRYSTAL_LORRITOR_505

#Region "PERCEPCIONES"

    Dim OPERACION As String

#Region "DIAS TRABAJADOS"


    ''' <summary>
    ''' Computes double overtime (10), triple overtime (11), holiday and rest-day work (17) and
    ''' Sunday work (18). One exempt allowance is shared across 10, 17 and 18, so each later concept
    ''' measures its exempt share against what EX10 and EX17 already hold. mPERIODO and
    ''' mCONCEPTOSHrs are not read. Only 10, 11 and EX10 are zeroed at the start, so 17, 18, EX17
    ''' and EX18 keep any earlier value when their concept is not captured.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' Zeroing first keeps a rerun from stacking on old values. EX10 must be zero when
                ' concept 10 is not captured, because the 17 and 18 branches subtract it from
                ' their cap.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

            End With

            With mTRABAJADOR

                Dim TipoHora As Integer
                ' TipoHora doubles the exempt cap when concept 10 reports 9 or more hours.
                ' Example: with a daily base of 100, Cap1 = 6 gives a cap of 100 × 5 × 1 = 500,
                ' and Cap1 = 10 gives 1000. Concepts 17 and 18 reuse this factor, taken from
                ' concept 10's hours.
                TipoHora = IIf(mCONCEPTOS.Item("10").Cap1 < 9, 1, 2)

                '10.- HORAS EXTRAS
                If mCONCEPTOS.Item("10").Capturado Then


                    ' Hours in Cap1 with Cap2 empty are paid at double the hourly rate, where the
                    ' hourly rate is the daily wage over 8 hours. Example: SueldoDiario 400 and 3
                    ' hours give 400 / 8 × 2 × 3 = 300. If Cap1 and Cap2 are both nonzero, neither
                    ' branch applies and Total stays at the zero set above.
                    If mCONCEPTOS.Item("10").Cap1 <> 0 And mCONCEPTOS.Item("10").Cap2 = 0 Then
                        mCONCEPTOS.Item("10").Total = .SueldoDiario / 8 * 2 * mCONCEPTOS.Item("10").Cap1
                    End If

                    ' Cap2 alone is taken as a ready-made amount, with no hourly calculation.
                    If mCONCEPTOS.Item("10").Cap1 = 0 And mCONCEPTOS.Item("10").Cap2 <> 0 Then
                        mCONCEPTOS.Item("10").Total = mCONCEPTOS.Item("10").Cap2
                    End If

                    Dim Exento10 As Double

                    ' Exempt ceiling of five base days, where the base day is the UMA or the
                    ' minimum wage depending on the concept's Exento_UMA flag, multiplied by
                    ' TipoHora.
                    Exento10 = IIf(mCONCEPTOS.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * TipoHora

                    ' A worker earning the minimum wage or less has the whole amount exempt.
                    ' Gravado ends at 0 and nothing is added to PGR1.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("10").Total
                        mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Total
                        mCONCEPTOS.Item("10").Gravado = (mCONCEPTOS.Item("10").Total) - (mCONCEPTOS.Item("10").Exento)
                    Else
                        ' Above minimum wage, half the amount is exempt up to the ceiling.
                        ' Example: Total 300 with a ceiling of 500 gives 150 exempt and 150
                        ' taxable. Total 1200 gives 600, which is over 500, so the else branch
                        ' exempts 500 and 700 goes to PGR1.
                        If mCONCEPTOS.Item("10").Total / 2 <= Exento10 Then
                            mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("10").Total / 2
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("10").Total / 2
                            mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Total / 2
                            mCONCEPTOS.Item("10").Gravado = (mCONCEPTOS.Item("10").Total) - (mCONCEPTOS.Item("10").Exento)
                        Else
                            mCONCEPTOS.Item("EX10").Total = Exento10
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("10").Total - Exento10)
                            mCONCEPTOS.Item("10").Exento = Exento10
                            mCONCEPTOS.Item("10").Gravado = (mCONCEPTOS.Item("10").Total) - (mCONCEPTOS.Item("10").Exento)
                        End If
                    End If

                End If

                '11.- HORAS EXTRAS TRIPLES
                If mCONCEPTOS.Item("11").Capturado Then
                    ' Triple overtime uses 3 times the hourly rate and is entirely taxable.
                    ' Example: SueldoDiario 400 and 2 hours give 400 / 8 × 3 × 2 = 300, all added
                    ' to PGR1. Only Cap1 is read here.
                    mCONCEPTOS.Item("11").Total = .SueldoDiario / 8 * 3 * mCONCEPTOS.Item("11").Cap1
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("11").Total
                    mCONCEPTOS.Item("11").Exento = 0
                    mCONCEPTOS.Item("11").Gravado = (mCONCEPTOS.Item("11").Total) - (mCONCEPTOS.Item("11").Exento)
                End If

                '17 FESTIVO T. COMPLETO Y DESCANSO LABORADO

                If mCONCEPTOS.Item("17").Capturado Then

                    ' Days in Cap1 are paid at twice the daily wage. Example: SueldoDiario 400 and
                    ' 1 day give 800. A nonzero Cap2 alone is taken as the amount. When both are
                    ' set or both are zero, Total keeps its previous value.
                    If mCONCEPTOS.Item("17").Cap1 <> 0 And mCONCEPTOS.Item("17").Cap2 = 0 Then
                        mCONCEPTOS.Item("17").Total = (.SueldoDiario * 2) * mCONCEPTOS.Item("17").Cap1
                    End If

                    If mCONCEPTOS.Item("17").Cap1 = 0 And mCONCEPTOS.Item("17").Cap2 <> 0 Then
                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap2
                    End If

                    ' Same ceiling formula as concept 10, but using concept 17's own Exento_UMA
                    ' flag.
                    Dim Exento17 As Double = IIf(mCONCEPTOS.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * TipoHora

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Gravado = (mCONCEPTOS.Item("17").Total) - (mCONCEPTOS.Item("17").Exento)
                    Else

                        ' The exempt half of 17 counts against the same ceiling as the exemption
                        ' already given to 10. Example: ceiling 500, EX10 150, Total 800. Then 400
                        ' + 150 = 550 exceeds 500, so the else branch applies.
                        If ((mCONCEPTOS.Item("17").Total / 2) + mCONCEPTOS.Item("EX10").Total <= Exento17) Then
                            mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Total / 2
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("17").Total / 2)
                            mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                            mCONCEPTOS.Item("17").Gravado = (mCONCEPTOS.Item("17").Total) - (mCONCEPTOS.Item("17").Exento)
                        Else
                            ' Only what EX10 left of the ceiling is exempt. Continuing the
                            ' example: 500 − 150 = 350 exempt, and 800 − 350 = 450 goes to PGR1
                            ' and Gravado.
                            mCONCEPTOS.Item("EX17").Total = Exento17 - mCONCEPTOS.Item("EX10").Total
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("EX17").Total)
                            mCONCEPTOS.Item("17").Exento = Exento17 - mCONCEPTOS.Item("EX10").Total
                            mCONCEPTOS.Item("17").Gravado = (mCONCEPTOS.Item("17").Total) - (mCONCEPTOS.Item("17").Exento)
                        End If
                    End If


                End If

                '18 PRIMA DOMINICAL LABORADO

                If mCONCEPTOS.Item("18").Capturado Then

                    ' Same day-based rule as concept 17: twice the daily wage per day in Cap1, or
                    ' the Cap2 amount when Cap1 is zero.
                    If mCONCEPTOS.Item("18").Cap1 <> 0 And mCONCEPTOS.Item("18").Cap2 = 0 Then
                        mCONCEPTOS.Item("18").Total = (.SueldoDiario * 2) * mCONCEPTOS.Item("18").Cap1
                    End If

                    If mCONCEPTOS.Item("18").Cap1 = 0 And mCONCEPTOS.Item("18").Cap2 <> 0 Then
                        mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap2
                    End If

                    Dim Exento18 As Double = IIf(mCONCEPTOS.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * TipoHora

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Total
                        mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total
                        mCONCEPTOS.Item("18").Gravado = (mCONCEPTOS.Item("18").Total) - (mCONCEPTOS.Item("18").Exento)
                    Else

                        ' Concept 18 charges its exempt half against the ceiling after both EX10
                        ' and EX17. Example: ceiling 1000, EX10 300, EX17 400, Total 800. Then 400
                        ' + 300 + 400 = 1100 exceeds 1000, so only 1000 − 300 − 400 = 300 is
                        ' exempt and 500 is taxable.
                        If ((mCONCEPTOS.Item("18").Total / 2) + mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("EX17").Total <= Exento18) Then
                            mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Total / 2
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("18").Total / 2)
                            mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                            mCONCEPTOS.Item("18").Gravado = (mCONCEPTOS.Item("18").Total) - (mCONCEPTOS.Item("18").Exento)
                        Else
                            mCONCEPTOS.Item("EX18").Total = Exento18 - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("EX18").Total)
                            mCONCEPTOS.Item("18").Exento = Exento18 - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                            mCONCEPTOS.Item("18").Gravado = (mCONCEPTOS.Item("18").Total) - (mCONCEPTOS.Item("18").Exento)
                        End If

                    End If


                End If

            End With

        Catch ex As Exception
            ' The error is reported and the method ends. Whatever concepts were already written
            ' stay as they are, and the driver keeps going.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sunday premium (19). The count of Sundays comes from Cap2, or else from Cap1. The amount is
    ''' count × daily wage × the PrimaDominical factor. The exemption is one base day per Sunday, so
    ''' any excess is taxable and added to PGR1. mPERIODO is not read.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' The block runs if any count is present or the concept is flagged captured.
                    ' With Capturado set but both counts zero, neither inner branch matches and
                    ' nothing is written.
                    If (.Item("19").Cap1 <> 0) Or (.Item("19").Cap2 <> 0) Or .Item("19").Capturado Then

                        Dim Exento19 As Double

                        If .Item("19").Cap2 <> 0 Then
                            ' A Cap2 count takes precedence and skips the eligibility checks
                            ' applied to Cap1 below. Example: 2 Sundays, SueldoDiario 400 and a
                            ' factor of 0.25 give 2 × 400 × 0.25 = 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Exento19 = IIf(mCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Exempt ceiling is one base day per Sunday. Continuing the example
                            ' with a base of 100: the ceiling is 200, and 200 is not above 200, so
                            ' the whole 200 is exempt and PGR1 is untouched.
                            If .Item("19").Total > Exento19 * .Item("19").Cap2 Then
                                .Item("EX19").Total = Exento19 * .Item("19").Cap2
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Exento19 * .Item("19").Cap2))
                                .Item("19").Exento = Exento19 * .Item("19").Cap2
                                .Item("19").Gravado = (.Item("19").Total) - (.Item("19").Exento)
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = (.Item("19").Total) - (.Item("19").Exento)
                            End If
                        ' Cap1 counts are subject to exclusion by worker type, department,
                        ' position and rest day. An excluded worker gets Capturado cleared and the
                        ' method exits without changing Total.
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr tests whether the trimmed key appears anywhere inside the
                            ' parameter string. A key therefore matches if it is contained in the
                            ' list text, not only if it equals one whole entry.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : GoTo Salir
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : GoTo Salir
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : GoTo Salir

                            ' A worker whose first or second rest day is the literal "DOMINGO"
                            ' gets no premium from Cap1, because Sunday is their regular rest day.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then .Item("19").Capturado = False : GoTo Salir


                            ' Same formula and exemption as the Cap2 branch, with Cap1 as the
                            ' number of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Exento19 = IIf(mCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > Exento19 * .Item("19").Cap1 Then
                                .Item("EX19").Total = Exento19 * .Item("19").Cap1
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Exento19 * .Item("19").Cap1))
                                .Item("19").Exento = Exento19 * .Item("19").Cap1
                                .Item("19").Gravado = (.Item("19").Total) - (.Item("19").Exento)
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = (.Item("19").Total) - (.Item("19").Exento)
                            End If
                        End If
                    End If
' The label sits inside both With blocks. The GoTo statements above leave the calculation but
' still close the blocks normally.
Salir:
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation pay (20A). A captured value is days in Cap1 times the daily wage, or
    ''' an amount in Cap2. Otherwise the settlement key picks the rule: "F09" reads a days factor
    ''' from a per-company table by whole years of service, and any other key accrues days since the
    ''' last anniversary. Afterwards DVAC receives 20A's days, and concept 21 is seeded with them so
    ''' the vacation premium is based on the same days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
         mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         mFINIQUITO As CLS_FINIQUITO)

        Dim mT As CLS_TRABAJADORc = mTRABAJADOR
        Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            ' Captured vacation pay is fully taxable and added to PGR1. Cap1 takes precedence over
            ' Cap2 even when both are set.
            If mC.Item("20A").Capturado Then
                If mC.Item("20A").Cap1 <> 0 Then
                    mC.Item("20A").Total = mC.Item("20A").Cap1 * mT.SueldoDiario
                Else
                    mC.Item("20A").Total = mC.Item("20A").Cap2
                End If

                mC.Item("PGR1").Total = mC.Item("PGR1").Total + mC.Item("20A").Total
                mC.Item("20A").Exento = 0
                mC.Item("20A").Gravado = (mC.Item("20A").Total) - (mC.Item("20A").Exento)

            Else
                '20 Vacaciones Proporcionales
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'SI NO SE ES CAPTURADA
                    mCONCEPTOS.Item("21").Cap1 = 0
                    ' Clearing 21's Cap1 and Capturado here means the check at the end of the
                    ' method re-seeds 21 from 20A's days unless 21 carries a Cap3 value.
                    mCONCEPTOS.Item("21").Capturado = False
                    Dim DiasADescansar As Double = 0

                    ' The accrual window starts at the most recent anniversary of the hire date.
                    ' If the leave date falls before that anniversary, the start moves back one
                    ' year so the window ends at the leave date.
                    Dim _mFechaUltAniv As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < _mFechaUltAniv Then
                        _mFechaUltAniv = DateAdd(DateInterval.Year, -1, _mFechaUltAniv)
                    End If

                    Dim _mDias As Integer

                    ' Inclusive day count: a window that starts and ends on the same day counts as
                    ' 1.
                    _mDias = DateDiff(DateInterval.Day, _mFechaUltAniv, mFINIQUITO.FechaBaja) + 1

                    Dim Dias_por_Sueldo As Double
                    Dim Dias_por_Dias As Double
                    Dim Vacaciones As Double
                    Dim Vacaciones_x_Dias As Double

                    ' Annual vacation days spread over 365 days. Example: PrestacionVacaciones 12
                    ' and 146 days in the window give 12 / 365 × 146 = 4.8 days, and with
                    ' SueldoDiario 400 the amount is 1920.
                    Dias_por_Sueldo = mT.PrestacionVacaciones / 365

                    Dias_por_Dias = DiasADescansar

                    Dias_por_Dias += (Dias_por_Sueldo * _mDias)

                    Vacaciones = Dias_por_Dias * mT.SueldoDiario

                    Vacaciones_x_Dias = mC.Item("20A").Total * (mT.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days, so DVAC and concept 21 see the
                    ' accrued days rather than a captured value.
                    mC.Item("20A").Cap1 = Dias_por_Dias
                    mC.Item("20A").Total = Vacaciones


                    ' Fully taxable, and added to PGR1. The "F09" branch below sets Gravado but
                    ' does not add to PGR1.
                    mC.Item("PGR1").Total = mC.Item("PGR1").Total + Vacaciones
                    mC.Item("20A").Exento = 0
                    mC.Item("20A").Gravado = (mC.Item("20A").Total) - (mC.Item("20A").Exento)
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                    Dim _mDias2 As Integer
                    ' Whole years of service, by integer division of the inclusive day count by
                    ' 365, with a minimum of 1. Example: 800 days gives 2, and 200 days gives 0,
                    ' which is raised to 1.
                    _mDias2 = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    _mDias2 = _mDias2 \ 365
                    _mDias2 = Decimal.Truncate(_mDias2)
                    _mDias2 = IIf(_mDias2 <= 0, 1, _mDias2)
                    Dim _mCantidad20A As Double = 0
                    ' FactoresDiferentes is asked for the company's factor row for that number of
                    ' years. Only the first row's VACACIONES_DIF is used, and a DBNull gives 0
                    ' days. A table with no rows makes Rows(0) raise an error, which the Catch
                    ' below reports.
                    Dim _mDtFact As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", _mDias2)
                    If _mDtFact IsNot Nothing Then
                        Dim _mRow As DataRow = _mDtFact.Rows(0)
                        _mCantidad20A = IIf(Not IsDBNull(_mRow.Item("VACACIONES_DIF")), _mRow.Item("VACACIONES_DIF"), 0)
                    End If
                    mC.Item("20A").Cap1 = _mCantidad20A
                    ' The table value is a number of days, which is then priced at the daily wage.
                    mC.Item("20A").Total = _mCantidad20A * mT.SueldoDiario
                    mC.Item("20A").Exento = 0
                    mC.Item("20A").Gravado = (mC.Item("20A").Total) - (mC.Item("20A").Exento)
                End If

            End If

            'Calcular Dias de Vacaciones
            '*****************************
            mCONCEPTOS.Item("DVAC").Total = mC.Item("20A").Cap1

            ' Cap3 and Cap1 are both tested together with the captured flag. When 21 has no
            ' captured input, it receives 20A's days and is marked captured, which sends
            ' p_21_PRIMA_VACACIONAL_FIN_ down its captured path.
            If (mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado) AndAlso (mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado) Then
                mCONCEPTOS.Item("21").Cap1 = mC.Item("20A").Cap1
                mCONCEPTOS.Item("21").Capturado = True
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
Salir:
    End Function

    ''' <summary>
    ''' Payout of the remaining vacation balance (20B) as days × daily wage, fully taxable, with
    ''' Gravado equal to Total and nothing added to PGR1. Captured Cap1 gives the days. Otherwise,
    ''' when the settlement's PagaVac is "SI", the days, entitlement and duration come from the
    ''' worker's first row in gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
         mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim cV As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mF As CLS_FINIQUITO = mFINIQUITO

            Dim _mRows As DataRow()
            Dim _mSaldo As Integer = 0
            Dim _mPrestacion As Integer = 0
            Dim _mDuracion As Integer = 0

            If cV.Item("20B").Capturado Then
                ' _mSaldo is an Integer, so a fractional Cap1 is rounded on assignment, to even on
                ' a tie: 2.5 becomes 2 and 3.5 becomes 4.
                _mSaldo = cV.Item("20B").Cap1
            Else

                'Si Paga vacaciones
                If mF.PagaVac = "SI" Then

                    ' Only the first matching row is used. With no row, or with PagaVac other than
                    ' "SI", all three values stay 0 and the payout is 0.
                    _mRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mF.ClaveTrabajador & "'")
                    If _mRows.Length > 0 Then
                        _mSaldo = _mRows(0).Item("SALDO")
                        _mPrestacion = _mRows(0).Item("PRESTACION")
                        _mDuracion = _mRows(0).Item("DURACION")
                        cV.Item("20B").Cap1 = _mSaldo
                        cV.Item("20B").Cap2 = _mPrestacion
                        cV.Item("20B").Cap3 = _mDuracion
                    End If

                End If

            End If

            ' These writes run on every path, so a captured 20B ends with Cap2 and Cap3 reset to
            ' 0.
            cV.Item("20B").Cap1 = _mSaldo
            cV.Item("20B").Cap2 = _mPrestacion
            cV.Item("20B").Cap3 = _mDuracion


            cV.Item("20B").Total = _mSaldo * mT.SueldoDiario
            cV.Item("20B").Exento = 0
            cV.Item("20B").Gravado = cV.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
Salir:

    End Function

    ''' <summary>
    ''' Vacation premium (21) dispatch. A captured flag or a Cap3 value chooses the captured
    ''' calculation, otherwise the proportional one. Because p_20A_VacacionesProporcion usually
    ''' marks 21 as captured with its days, the captured path is the one normally taken when the
    ''' driver runs 20A first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim cV As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim cA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If cV.Item("21").Capturado Or cV.Item("21").Cap3 <> 0 Then

                p_21_PRIMA_VACACIONAL_CAPTURADA_(mT, mP, cV, cA)

            Else

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mT, mP, cV, cA)

            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Proportional year-end bonus (30). A captured Cap1, or else Cap2, is taken directly as an
    ''' amount. Otherwise the settlement key chooses between days worked this year and a per-company
    ''' days factor. The exempt part is 30 base days minus the EX30 already exempted this year. This
    ''' method sets Exento and Gravado but does not add to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim cV As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cVANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mT As CLS_TRABAJADOR = mTRABAJADOR
            Dim _mDias As Integer
            Dim DiasPorDias As Integer
            Dim DiasPorSueldo As Double
            Dim Aguinaldo As Double

            If cV.Item("30").Capturado Then
                If cV.Item("30").Cap1 <> 0 Then
                    cV.Item("30").Total = cV.Item("30").Cap1
                ElseIf cV.Item("30").Cap2 <> 0 Then
                    cV.Item("30").Total = cV.Item("30").Cap2
                Else
                    cV.Item("30").Total = 0
                End If
            Else

                ' Non-"F09" settlements accrue from the start of the leave year, or from the hire
                ' date when hiring happened later that year.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim mFechaUltimoAUsado As Date
                    ' The year is FechaBaja's. A worker hired that year counts from the hiring date
                    ' instead.
                    mFechaUltimoAUsado = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                    If mFINIQUITO.FechaIngreso >= mFechaUltimoAUsado Then
                        mFechaUltimoAUsado = mFINIQUITO.FechaIngreso
                    End If

                    Dim nASC As Integer = 0
                    ' Absences of types F, P, X and S inside the accrual window reduce the days
                    ' counted. Dates are written as MM/dd/yyyy between # marks, as DataTable
                    ' filter expressions require. Each matching row counts as one day.
                    Dim DtFechaAusen As DataTable = mT.GetAusentismos()
                    If DtFechaAusen IsNot Nothing Then
                        Dim _mFiltro As String = "(fecha_ausentismo>=#" & _
         Format(mFechaUltimoAUsado, "MM/dd/yyyy") & "#)" & _
         " AND (fecha_ausentismo<=#" & _
         Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
         " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim Rows() As DataRow = DtFechaAusen.Select(_mFiltro)
                        nASC = Rows.Length
                    End If


                    ' Inclusive days minus absences. Example: a 120-day window with 4 absences
                    ' gives 116 days. PrestacionAguinaldo 15 gives 15 / 365 × 116 ≈ 4.77 days, and
                    ' with SueldoDiario 400 that is about 1907.
                    _mDias = DateDiff(DateInterval.Day, mFechaUltimoAUsado, mFINIQUITO.FechaBaja) + 1 - nASC
                    DiasPorSueldo = mT.PrestacionAguinaldo / 365

                    DiasPorDias = _mDias

                    Aguinaldo = DiasPorSueldo * DiasPorDias * mT.SueldoDiario

                    ' Cap1 stores the accrued days, not the amount, in the computed path. In the
                    ' captured path above, Cap1 was read as an amount.
                    cV.Item("30").Cap1 = DiasPorSueldo * DiasPorDias
                    cV.Item("30").Total = Aguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim _mDias2 As Integer
                    ' Same whole-years rule and factor lookup as the "F09" vacation branch, here
                    ' reading AGUINALDO_DIF as days priced at the daily wage.
                    _mDias2 = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    _mDias2 = _mDias2 \ 365
                    _mDias2 = Decimal.Truncate(_mDias2)
                    _mDias2 = IIf(_mDias2 <= 0, 1, _mDias2)
                    Dim _mCantidad30 As Double = 0
                    Dim _mDtFact As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", _mDias2)
                    If _mDtFact IsNot Nothing Then
                        Dim _mRow As DataRow = _mDtFact.Rows(0)
                        _mCantidad30 = IIf(Not IsDBNull(_mRow.Item("AGUINALDO_DIF")), _mRow.Item("AGUINALDO_DIF"), 0)
                    End If
                    cV.Item("30").Cap1 = _mCantidad30
                    cV.Item("30").Total = _mCantidad30 * mT.SueldoDiario
                End If


            End If

            'EXENTO VARIABLE

            Dim Exento30_SD As Double

            ' Exempt allowance is 30 base days, reduced by EX30 accumulated this year and floored
            ' at zero. Example: a base of 100 gives 3000. With 1000 already exempted, 2000
            ' remains, so a bonus of 1907 is fully exempt and one of 2500 splits into 2000 exempt
            ' and 500 taxable.
            Exento30_SD = IIf(cV.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            Exento30_SD = Exento30_SD - cVANUALES.Item("EX30").AcumuladoAnual

            Exento30_SD = IIf(Exento30_SD < 0, 0, Exento30_SD)

            ' With the allowance floored at zero, exactly one of the three branches applies. A
            ' zero allowance leaves the whole bonus taxable.
            If cV.Item("30").Total > Exento30_SD And Exento30_SD > 0 Then
                cV.Item("EX30").Total = Exento30_SD
                cV.Item("30").Exento = Exento30_SD
                cV.Item("30").Gravado = (cV.Item("30").Total) - (cV.Item("30").Exento)
            ElseIf cV.Item("30").Total <= Exento30_SD And Exento30_SD > 0 Then
                cV.Item("EX30").Total = cV.Item("30").Total
                cV.Item("30").Exento = cV.Item("30").Total
                cV.Item("30").Gravado = (cV.Item("30").Total) - (cV.Item("30").Exento)
            ElseIf Exento30_SD = 0 Then
                cV.Item("EX30").Total = 0
                cV.Item("30").Exento = 0
                cV.Item("30").Gravado = (cV.Item("30").Total) - (cV.Item("30").Exento)
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
Salir:
    End Function

    ''' <summary>
    ''' Indemnization (32). Amount and days are set here, while Exento and Gravado are not. For keys
    ''' other than "F05", a captured value is Cap1 days × daily wage, or a Cap2 or Cap3 amount.
    ''' Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and
    ''' AntiguedadDias decides. "F05" uses the same priority but prices days at Cap3 instead of
    ''' SueldoDiario, whether or not the concept is captured.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' When a ready amount is given, Cap1 is back-computed as days by dividing by
                    ' the daily wage.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months give Cap1 90 and, at
                        ' SueldoDiario 400, Total 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else

                    ' Under "F05", Cap3 acts as the daily rate. Example: IndeminizacionDias 20
                    ' with Cap3 500 gives Total 10000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try

    End Function

    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mFINIQUITO As CLS_FINIQUITO)

        Try


            Dim Exento32A As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nDias32A As Double


            If mCONCEPTOS.Item("32A").Capturado Then
                nDias32A = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                nDias32A = mFINIQUITO.AntiguedadDias
                nDias32A = nDias32A / 365
                ' Example: 2000 days gives 5.479, whose fraction 0.479 is below 0.49, so the
                ' fractional value is kept. 2200 days gives 6.027, which stays 6.027. 1990 days
                ' gives 5.452, so it also stays fractional. A value such as 5.49 becomes 6.
                If nDias32A - Decimal.Truncate(nDias32A) >= 0.49 Then
                    nDias32A = Decimal.Truncate(nDias32A) + 1
                Else
                    nDias32A = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' This recomputation also overwrites a captured Total when either condition holds.
            If nDias32A > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = nDias32A * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = nDias32A * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = (mCONCEPTOS.Item("32A").Total) - (mCONCEPTOS.Item("32A").Exento)


        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Retirement gratuity (32B) is only ever a captured Cap1 amount. When not captured, Total
    ''' keeps any earlier value. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium (33). The daily wage used is capped at twice the base day (UMA when
    ''' AplicaUma is "SI", else minimum wage). A captured concept takes Cap1 days at that capped
    ''' wage, or a Cap2 amount. Otherwise, for key "F03" or seniority of 15 or more, the amount is
    ''' rounded years × PrimaAntiguedad days per year × capped wage. When neither condition holds,
    ''' Total is not written.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim PrimaMaximo33 As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: base 100 gives a cap of 200. SueldoDiario 400 is above it, so Cap1
                    ' = 12 gives 12 × 200 = 2400. A SueldoDiario of 150 would give 1800.
                    If mTRABAJADOR.SueldoDiario > (PrimaMaximo33 * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (PrimaMaximo33 * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    Dim _mAntig As Double

                    _mAntig = mFINIQUITO.Antiguedad

                    ' Years round up at a fraction of 0.49 or more, otherwise they truncate.
                    ' Example: 7.6 becomes 8 and 7.3 becomes 7. With a capped wage of 200 and 12
                    ' days per year, 8 years give 200 × 12 × 8 = 19200.
                    If _mAntig - Decimal.Truncate(_mAntig) >= 0.49 Then
                        _mAntig = Decimal.Truncate(_mAntig) + 1
                    Else
                        _mAntig = Decimal.Truncate(_mAntig)
                    End If

                    If mTRABAJADOR.SueldoDiario > (PrimaMaximo33 * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (PrimaMaximo33 * 2) * mFINIQUITO.PrimaAntiguedad * (_mAntig)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * (_mAntig)
                    End If

                End If

                ' Same calculation as the "F03" block. When both conditions hold, the second block
                ' rewrites identical values.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Dim _mAntig As Double

                    _mAntig = mFINIQUITO.Antiguedad

                    If _mAntig - Decimal.Truncate(_mAntig) >= 0.49 Then
                        _mAntig = Decimal.Truncate(_mAntig) + 1
                    Else
                        _mAntig = Decimal.Truncate(_mAntig)
                    End If


                    If mTRABAJADOR.SueldoDiario > (PrimaMaximo33 * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (PrimaMaximo33 * 2) * mFINIQUITO.PrimaAntiguedad * (_mAntig)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * (_mAntig)
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality bonus variant (40B). A captured Cap1 replaces Total. Otherwise Total keeps what
    ''' earlier bonus methods left in it. The whole Total is added to PGR1 as taxable. The other
    ''' parameters are not read.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION,
mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = (.Item("40B").Total) - (.Item("40B").Exento)

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus variant (41A). A captured Cap2 takes precedence over Cap1, and the result
    ''' is copied into 53E. An uncaptured Total keeps its earlier value. Either way, Total is added
    ''' to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION,
mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = (.Item("41A").Total) - (.Item("41A").Exento)

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Attendance bonus (41C) is Cap1 days × daily wage when captured. The driver calls it after
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so 40B has already added its own Total to PGR1 before this
    ''' method changes it. 41C's own Total is added to PGR1 separately below.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION,
mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR

            If cC.Item("41C").Capturado Then
                cC.Item("41C").Total = cC.Item("41C").Cap1 * mT.SueldoDiario
                ' This adds the 41C amount to 40B's Total and resets its exempt and taxed split.
                cC.Item("40B").Total = cC.Item("40B").Total + cC.Item("41C").Total
                cC.Item("40B").Exento = 0
                cC.Item("40B").Gravado = (cC.Item("40B").Total) - (cC.Item("40B").Exento)
            End If

            cC.Item("PGR1").Total = cC.Item("PGR1").Total + cC.Item("41C").Total
            cC.Item("41C").Exento = 0
            cC.Item("41C").Gravado = (cC.Item("41C").Total) - (cC.Item("41C").Exento)

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "OTRAS PERCEPCIONES"


    ''' <summary>
    ''' Worker savings fund payout (44), fully exempt. A captured concept uses the first nonzero of
    ''' Cap1, Cap2 and Cap3. Otherwise it is the balance of saldo 54 plus concept 42's current
    ''' Total, so 42 must be computed first. EX44 is assigned here, not added to, so this method
    ''' must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds onto EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)


        '44.- LIQUIDACION FONDO DE AHORRO

        Try

            With mCONCEPTOS.Item("44")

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

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else

                    ' With no 54 balance, Total and Exento are not reset, so 42's Total is added
                    ' onto whatever they already held.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo

                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Company savings fund payout (44A). The rules are the same as for 44, using balance 54A. Here
    ''' EX44 is added to, so after both methods it holds the sum of the 44 and 44A exemptions.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)

        '44.- LIQUIDACION FONDO DE AHORRO
        Try

            With mCONCEPTOS.Item("44A")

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

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "DEDUCCIONES"

#Region "PERCEPCIONES EN ESPECIE"

    ''' <summary>
    ''' Grocery vouchers (45), with the amount and its exempt split recorded under concept 49 and
    ''' EX49. Days come from DNOM when it is nonzero, else from DVIG, plus SEPD and DPEND. The
    ''' exempt ceiling is one base day per counted day. A captured Cap1 amount is fully exempt.
    ''' Otherwise the amount is daily wage × days × a rate that depends on whether the worker type
    ''' starts with "S".
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
            mPERIODO As CLS_PERIODO,
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            mANUALES As CLS_COLLECTION_CONCEPTOS,
            mSALDOS As CLS_SALDOS_COLLECTION,
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCP As CLS_PERIODO = mPERIODO
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim vT As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mT.Clave.Trim, mCP.Ejercicio, mCP.MesAcumula)
            Dim vA As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mT.Clave.Trim, mCP.Ejercicio, mCP.MesAcumula)

            Dim nDiasVigente As Integer
            Dim jDiasAuxiliares As Double


            ' DNOM wins whenever it is nonzero. If both DNOM and DVIG are zero, none of the
            ' branches runs and the count starts at 0. nDiasVigente is an Integer, so fractional
            ' day totals are rounded.
            If cC.Item("DVIG").Total <> 0 And cC.Item("DNOM").Total = 0 Then
                nDiasVigente = cC.Item("DVIG").Total
            ElseIf cC.Item("DVIG").Total = 0 And cC.Item("DNOM").Total <> 0 Then
                nDiasVigente = cC.Item("DNOM").Total
            ElseIf cC.Item("DVIG").Total <> 0 And cC.Item("DNOM").Total <> 0 Then
                nDiasVigente = cC.Item("DNOM").Total
            End If

            nDiasVigente = nDiasVigente + cC.Item("SEPD").Total + cC.Item("DPEND").Total

            ' The × 30 and / 30 cancel, leaving base day × days. Example: base 100 and 15 days
            ' give a ceiling of 1500.
            jDiasAuxiliares = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            jDiasAuxiliares = (jDiasAuxiliares / 30) * nDiasVigente

            Dim SalarioNoPagado As Double = 0

            mCONCEPTOS.Item("45").Total = SalarioNoPagado

            If cC.Item("45").Capturado Then

                SalarioNoPagado = cC.Item("45").Cap1
                mCONCEPTOS.Item("45").Total = SalarioNoPagado
                mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                mCONCEPTOS.Item("EX49").Total = SalarioNoPagado
                mCONCEPTOS.Item("49").Exento = SalarioNoPagado
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

            Else

                Dim _mQuincena As Double

                If Mid(mT.TipoTrabajador.Trim, 1, 1) = "S" Then
                    _mQuincena = gPARAMS02.ValesDespensaSp
                Else
                    _mQuincena = gPARAMS02.ValesDespensaCp
                End If

                ' Example: SueldoDiario 400, 15 days and a rate of 0.1 give 600. That is under the
                ' 1500 ceiling, so 49 is 600, all exempt, and Gravado is 0.
                SalarioNoPagado = (mT.SueldoDiario * nDiasVigente) * _mQuincena
                mCONCEPTOS.Item("45").Total = SalarioNoPagado

                Dim _Exento As Double = IIf(mCONCEPTOS.Item("45").Total <= jDiasAuxiliares, mCONCEPTOS.Item("45").Total, jDiasAuxiliares)
                mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                mCONCEPTOS.Item("EX49").Total = _Exento
                mCONCEPTOS.Item("49").Exento = _Exento
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Voucher complement (45A). Total starts at 0. A captured Cap2 amount is taken as is. With a
    ''' captured Cap1 instead, an amount is computed only for company "005" at month end in branches
    ''' "005" or "012", and then clipped to 30 base days. Whatever results is added to PGR1 as fully
    ''' taxable. An uncaptured concept stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim cM As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mCP As CLS_PERIODO = mPERIODO

            cC.Item("45A").Total = 0

            ' Loads the worker's basic kardex data before the values below are read. The effect of
            ' this call is not visible in this class.
            mT.LoadKardexBasico()

            Dim _mDiasPeriodo As Double

            ' Days in the calendar month of the period's start date, used as the proration divisor
            ' for categories other than "C".
            _mDiasPeriodo = Date.DaysInMonth(Year(mCP.FechaInicial), Month(mCP.FechaInicial))


            Dim DiasVigente As Double
            ' Days counted: DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. All of these must already
            ' be set by the day-count methods.
            DiasVigente = cC.Item("DVIG").Total + cC.Item("DVAC").Total + cC.Item("SEPD").Total + cC.Item("DPEND").Total
            DiasVigente = DiasVigente - cC.Item("DAUS").Total
            DiasVigente = DiasVigente + cC.Item("DIASO").Total

            Dim DiasVigenteAcumuladoMesAnterior As Double
            DiasVigenteAcumuladoMesAnterior = cM.Item("DVIG").AcumuladoMensual + cM.Item("DVAC").AcumuladoMensual + cM.Item("SEPD").AcumuladoMensual + cM.Item("DPEND").AcumuladoMensual
            DiasVigenteAcumuladoMesAnterior = DiasVigenteAcumuladoMesAnterior - cM.Item("DAUS").AcumuladoMensual
            DiasVigenteAcumuladoMesAnterior = DiasVigenteAcumuladoMesAnterior + cM.Item("DIASO").AcumuladoMensual

            Dim Exento As Double

            ' Ceiling of 30 base days, rounded to a whole amount. Math.Round rounds a .5 tie to
            ' the even neighbour.
            Exento = IIf(cC.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            Exento = Math.Round(Exento, 0)


            If cC.Item("45A").Capturado Then

                If cC.Item("45A").Cap2 <> 0 Then
                    cC.Item("45A").Total = cC.Item("45A").Cap2
                Else


                    If mT.ClaveCompania.Trim = "005" And mCP.IsMesFin And mT.ClaveSucursal.Trim = "005" Then
                        If mT.CategoriaFactor.Trim = "C" Then
                            ' Category "C" prorates over a fixed 30 days. Example: Cap1 600 and 15
                            ' days give 600 / 30 × 15 = 300. In a 31-day month, another category
                            ' would get 600 / 31 × 15 ≈ 290.32.
                            cC.Item("45A").Total = (cC.Item("45A").Cap1 / 30) * DiasVigente
                        Else
                            cC.Item("45A").Total = (cC.Item("45A").Cap1 / _mDiasPeriodo) * DiasVigente
                        End If
                    End If

                    If mT.ClaveCompania.Trim = "005" And mCP.IsMesFin And mT.ClaveSucursal.Trim = "012" Then
                        If mT.CategoriaFactor.Trim = "C" Then
                            cC.Item("45A").Total = (cC.Item("45A").Cap1 / 30) * DiasVigente
                        Else
                            cC.Item("45A").Total = (cC.Item("45A").Cap1 / _mDiasPeriodo) * DiasVigente
                        End If
                    End If

                    If cC.Item("45A").Total > Exento Then
                        cC.Item("45A").Total = Exento
                    End If

                End If
            End If


            cC.Item("PGR1").Total = cC.Item("PGR1").Total + cC.Item("45A").Total
            cC.Item("45A").Exento = 0
            cC.Item("45A").Gravado = (cC.Item("45A").Total) - (cC.Item("45A").Exento)

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

#End Region

#Region "OTRAS DEDUCCIONES"


    ''' <summary>
    ''' Savings-bank payout (49Y). A captured concept uses the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise Total is the balance of saldo 64, or keeps its previous value when no such balance
    ''' exists. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Y")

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

                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Savings-bank interest (49Z) comes only from captured values. The first nonzero of Cap1, Cap2
    ''' and Cap3 is used. When not captured, Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Z")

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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try


Salir:

    End Function

#End Region

#End Region

#Region "DESCUENTOS_LEGALES"

    '51.- I.S.P.T.
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
AplicaPagoSubs As Boolean)

        Try

            ' Income tax for the settlement is delegated to CalculaISRFiniquitoIncisoC. The driver
            ' passes the settlement's AplicaPagoSubs flag as the last argument. The driver calls
            ' this after PERC, EXEN and PGR1 are totalled, so those totals must already be final.
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try

Salir:

    End Function

    ''' <summary>
    ''' Voucher deduction (53). A captured Cap1 is used directly. Otherwise it equals the voucher
    ''' perception 45, floored at zero, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Existen ajustes en el finiquito 
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else

                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Savings fund return deduction (54B). A captured concept uses the first nonzero of Cap1, Cap2
    ''' and Cap3. Otherwise it is balance 54, plus balance 54A when present, plus twice concept 42's
    ''' Total, minus the 54B already deducted this year. Example: 5000 + 5000 + 2 × 200 − 1000 =
    ''' 9400. Without a 54 balance, Total keeps its previous value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim AcumuladoAnual54B As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim c54B As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If c54B.Capturado Then

                If c54B.Cap1 <> 0 Then
                    c54B.Total = c54B.Cap1
                ElseIf c54B.Cap2 <> 0 Then
                    c54B.Total = c54B.Cap2
                ElseIf c54B.Cap3 <> 0 Then
                    c54B.Total = c54B.Cap3
                Else
                    c54B.Total = 0
                End If

            Else

                If mSALDOS.Item("54") IsNot Nothing Then

                    c54B.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (c.Item("42").Total * 2) - AcumuladoAnual54B

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    ' *** DESCUENTOS SINDICALES QUE SIRVEN DE BASE PARA EL 58A ***

    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Union dues (58). The amount starts at 0 and is only recalculated when the concept is
        ' captured or DVIG is nonzero.
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCP As CLS_PERIODO = mPERIODO
                Dim cM As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim CuotaSindicalDef58 As Double
                CuotaSindicalDef58 = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then

                    ' VB And binds tighter than Or. The test therefore reads: (category "S", a
                    ' nonzero monthly amount and a company outside the listed ones) or (company
                    ' "005" in any branch other than "005"). The second half alone applies the
                    ' fixed amount, whatever the category.
                    If mT.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
    And (mT.ClaveCompania.Trim <> "001" And mT.ClaveCompania.Trim <> "002" And mT.ClaveCompania.Trim <> "003" _
    And mT.ClaveCompania.Trim <> "004" And mT.ClaveCompania.Trim <> "006" And mT.ClaveCompania.Trim <> "012" And mT.ClaveCompania.Trim <> "009") _
    Or (mT.ClaveCompania.Trim = "005" And mT.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto


                    Else
                        If mT.CategoriaFactor.Trim = "S" Then
                            If mT.ClaveCompania.Trim = "003" Then
                                ' Company "003" charges 3% of daily wage per payroll day. Example:
                                ' SueldoDiario 400 and DNOM 15 give 400 × 0.03 × 15 = 180.
                                .Item("58").Total = mT.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            If mT.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                ' Company "009" charges twice the fixed amount, less what was
                                ' already accumulated this month under 58A.
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - cM.Item("58A").AcumuladoMensual
                            End If
                        End If

                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Deduction 58A for companies "009" and "012", category "S", with at least one payroll day. A
    ''' captured Cap1 is used directly. Otherwise the month is topped up to 69. Example: 40 already
    ''' accumulated gives 29. When 69 or more is already accumulated, Total is not written.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim cM As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR

                If (mT.ClaveCompania.Trim = "009" Or mT.ClaveCompania.Trim = "012") AndAlso (mT.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        If cM.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - cM.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 58B uses the same eligibility as 58A and tops the month up to 5. Example: 2
    ''' already accumulated gives 3. When nothing is missing, Total is left unwritten.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim cM As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR

                If (mT.ClaveCompania.Trim = "009" Or mT.ClaveCompania.Trim = "012") AndAlso (mT.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If cM.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - cM.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Housing insurance (66) applies only when concept 56 has a nonzero Total, so the credit
    ''' discount must run first. A captured concept uses the first nonzero of Cap1, Cap2 and Cap3,
    ''' and all zero gives 0. Otherwise the bimonthly accumulation is topped up to
    ''' PolizaSeguroInfonavit. Example: a policy of 15 with 10 already deducted gives 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim cM As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If cM.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - cM.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If

                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overdraft deduction (99) comes only from captured Cap1. When not captured, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "CALCULOS"

    ''' <summary>
    ''' Incapacity days (DINCAP). A captured Cap1 is used directly. Otherwise absences of type 'I'
    ''' are counted between the period's cut dates, when TipoCorteIncapacidades is "A", or its
    ''' regular dates. The start moves to the worker's last movement date when that date falls
    ''' inside the window. No absence table gives 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCP As CLS_PERIODO = mPERIODO

            Dim DtFechaAusen As DataTable
            Dim mFiltro As String
            Dim Inca As Integer = 0

            If cC.Item("DINCAP").Capturado Then
                cC.Item("DINCAP").Total = cC.Item("DINCAP").Cap1
            Else
                '---------------------------------------------
                '"Proyeccion de Dias Siniestrados";
                Dim mFechaInicio As Date
                Dim mFechaFin As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicio = mCP.FechaCorteInicial
                    mFechaFin = mCP.FechaCorteFinal
                Else
                    mFechaInicio = mCP.FechaInicial
                    mFechaFin = mCP.FechaFinal
                End If

                ' Days before a movement inside the window are excluded. Example: a window from
                ' day 1 to day 15 with a movement on day 6 counts only days 6 to 15.
                If mT.FechaUltimoMov >= mFechaInicio And mT.FechaUltimoMov <= mFechaFin Then
                    mFechaInicio = mT.FechaUltimoMov
                End If

                DtFechaAusen = mT.GetAusentismos()
                If DtFechaAusen IsNot Nothing Then
                    mFiltro = "(fecha_ausentismo>=#" & _
 Format(mFechaInicio, "MM/dd/yyyy") & "#)" & _
 " AND (fecha_ausentismo<=#" & _
 Format(mFechaFin, "MM/dd/yyyy") & "#)" & _
 " AND (tipo_ausentismo IN ('I'))"

                    Dim Rows() As DataRow = DtFechaAusen.Select(mFiltro)
                    Inca = Rows.Length

                End If

                cC.Item("DINCAP").Total = Inca

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absence days (DIASF). A captured Cap1 is used directly. Otherwise they are
    ''' counted only when PagoVigencia is "NO", and the count is the number of gdtFALTAS rows whose
    ''' cve146 equals the worker key. With any other PagoVigencia, DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
  mPERIODO As CLS_PERIODO,
  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCP As CLS_PERIODO = mPERIODO

            Dim Falta As Integer = 0
            Dim mFilter As String

            If cC.Item("DIASF").Capturado Then
                cC.Item("DIASF").Total = cC.Item("DIASF").Cap1
            Else

                'Si es catorcenal los días no son lunes a sabado (son los días trabajados en la catorcena)
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mFechaInicio As Date
                    Dim mFechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mCP.FechaCorteInicial
                        mFechaFin = mCP.FechaCorteFinal
                    Else
                        mFechaInicio = mCP.FechaInicial
                        mFechaFin = mCP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= mFechaInicio And mT.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mT.FechaUltimoMov
                    End If

                    mFilter = "(cve146='" & mT.Clave.Trim & "')"
                    Falta = gdtFALTAS.Select(mFilter).Length

                    ' Payroll type "1" is capped at 6 absences, so 8 matching rows record 6.
                    If mT.ClaveTipoNomina.Trim = "1" And Falta > 6 Then
                        Falta = 6
                    End If

                    cC.Item("DIASF").Cap1 = Falta
                    cC.Item("DIASF").Total = Falta

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Days worked (DVIG), net of vacation days. A nonzero Cap1 or a captured flag gives Cap1. When
    ''' PagoConfianza is set, a worker not of type "SA" in a month-end period of 15 or more days,
    ''' with more than 15 days worked, is capped at 15 − DVAC. Every other case is DiasTrabajados −
    ''' DVAC. The result is floored at 0. DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Declared outside the Try so the Catch message can include the worker key.
        Dim mT As CLS_TRABAJADORc

        Try
            mT = mTRABAJADOR
            Dim mCP As CLS_PERIODO = mPERIODO
            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cC.Item("DVIG").Cap1 <> 0 Or cC.Item("DVIG").Capturado Then
                cC.Item("DVIG").Total = cC.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza = True Then
                If mT.TipoTrabajador.Trim <> "SA" And mCP.IsMesFin = True Then
                    If mCP.Dias >= 15 And mT.DiasTrabajados > 15 Then
                        ' Example: DiasTrabajados 16, period of 16 days and DVAC 3 give 15 − 3 =
                        ' 12 instead of 13.
                        cC.Item("DVIG").Total = 15 - cC.Item("DVAC").Total
                    Else
                        cC.Item("DVIG").Total = mT.DiasTrabajados - cC.Item("DVAC").Total
                    End If
                Else
                    cC.Item("DVIG").Total = mT.DiasTrabajados - cC.Item("DVAC").Total
                End If
            Else
                cC.Item("DVIG").Total = mT.DiasTrabajados - cC.Item("DVAC").Total
            End If

            If cC.Item("DVIG").Total < 0 Then cC.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mT.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Absence days (DAUS). Rows of types F, I, O, P, R, S and PE inside the period's cut dates are
    ''' counted, stored in DAUS and subtracted from DVIG, which is floored at 0. DVIG must be set
    ''' first. A second run would subtract again, because DVIG is reduced in place. With no absence
    ''' table, nAus stays 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mANUALES As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION,
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim cC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCP As CLS_PERIODO = mPERIODO

            Dim mMes As Integer = CInt(mCP.FechaCorteFinal.Month.ToString()) - 1
            Dim mAño As Integer = CInt(mCP.FechaCorteFinal.Year.ToString())

            If mMes <= 0 Then
                mMes = 12
                mAño = mAño - 1
            End If

            Dim FI As Date = CDate("23" & "/" & mMes & "/" & mAño)
            Dim FF As Date = CDate("22" & "/" & mCP.FechaCorteFinal.Month.ToString() & "/" & mCP.FechaCorteFinal.Year.ToString())

            Dim DtFechaAusen As DataTable = mT.GetAusentismos()
            Dim mFiltro As String
            Dim nAus As Integer

            If DtFechaAusen IsNot Nothing Then
                mFiltro = "(fecha_ausentismo>=#" & _
                Format(mCP.FechaCorteInicial, "MM/dd/yyyy") & "#)" & _
                " AND (fecha_ausentismo<=#" & _
                Format(mCP.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                Dim Rows() As DataRow = DtFechaAusen.Select(mFiltro)
                nAus = Rows.Length

            End If

            cC.Item("DAUS").Total = 0
            cC.Item("DAUS").Total = nAus

            cC.Item("DVIG").Total -= cC.Item("DAUS").Total

            If cC.Item("DVIG").Total < 0 Then cC.Item("DVIG").Total = 0


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS GENERALES"

    ''' <summary>
    ''' Net pay (TOTA) rounded to a whole amount, with the difference recorded as REDO and added to
    ''' DEDU so that PERC − DEDU equals the rounded net. Example: a net of 1234.56 rounds to 1235,
    ''' REDO is −0.44, and DEDU falls by 0.44. Math.Round uses banker's rounding here, so 1234.5
    ''' becomes 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim Total As Double
            Dim Redondeo As Double

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Total = Math.Round(.Item("TOTA").Total, 0)
                Redondeo = .Item("TOTA").Total - Total
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = Total
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try

    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Exempt amounts for the indemnization concepts are computed by
            ' EXENTOS_INDEMNIZACION_G_. The driver runs it after 32, 32A, 32B and 33 have set
            ' their Totals.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Runs the whole settlement calculation in a fixed order over the shared collections. Absence
    ''' and incapacity counts come first, then vacation days, then days worked and payroll days.
    ''' Perceptions and their exempt splits follow, then the perception totals and income tax, then
    ''' deductions, provisions and the final perception, deduction and net totals. Unlike the
    ''' individual methods, an error here is shown and then rethrown, so the caller sees the
    ''' failure.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION,
    mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
    mANUALES As CLS_COLLECTION_CONCEPTOS,
    mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

            ' Individual absence categories are counted before the combined absence count and
            ' before the worked days that depend on them.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation days must exist before days worked, which subtract them.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day count runs only for "SEMANAL" periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime is computed before Sunday premium and vacation concepts. Within this call,
            ' 10 is computed before 17 and 18 so that they see EX10.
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
            ' 20A must precede 21, because it seeds concept 21 with the vacation days it computed.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The year-end bonus reads the year's accumulated EX30 from mANUALES to size its
            ' remaining exemption.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Indemnization exemptions run only after 32, 32A, 32B and 33 have their final
            ' amounts.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The base punctuality and attendance bonuses run before their settlement variants,
            ' which keep or replace their Totals and add them to PGR1.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C runs after 40B, so the amount it adds to 40B's Total is not part of what 40B
            ' already added to PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Savings fund contribution 42 is computed before the savings and voucher concepts
            ' that read its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Vouchers 45 are computed before 45A and before deduction 53, which copies 45's
            ' Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            'CALCULO EXCENTOS GRAVADOS Y NETO
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception, exempt and taxable totals are built here so the income tax step below
            ' works on them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'DEDUCCIONES

            'Antes Poroyectaba ISPT ahora proyecta SUBS
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ' Remaining tax adjustments and social security follow the income tax, in this order.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Voucher deduction 53 runs after the income tax block and reads the 45 perception
            ' computed earlier.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PASO1: Infonavit proyecta imss
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' The housing credit deduction runs only for workers with days worked left in the
                ' period.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '¿Descuentos del Sindicato?
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' The union deductions run in the order 58, 58A, 58B.
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            'PASO 2 : INFONAVIT PROYECTA IMSS

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Housing insurance 66 depends on concept 56's Total, so it follows the credit
                ' deduction and has the same days-worked condition.
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PERCEPCIONES EN ESPECIE SE CARGAN COMO OTRAS PERCEPCIONES EN CAPTURA DE FINIQ

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Employer provisions are computed after all perceptions and deductions are in place.
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions are totalled a second time because later steps may have changed them.
            ' Deductions are then totalled before the payment concept is produced.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
            ' Rethrows the original exception with its stack intact after the message is shown.
            Throw
        End Try

    End Sub


End Class
