' Computes the amounts of a termination settlement for one worker by filling a shared collection
' of concepts keyed by short codes. Each method reads and writes an entry's Total, Exento and
' Gravado and its captured inputs Cap1 to Cap3. Most follow one pattern: a concept flagged
' Capturado takes its amount from its captured fields; otherwise it is derived from the daily
' wage, the settlement dates, fund balances or this month's and year's accumulations, with
' gPARAMS02 supplying the wage ceilings. Exempt portions go to EX-prefixed entries and taxable
' remainders are added to PGR1 or PGR2, which the tax step reads later. ProcesarCalculoFiniquito
' fixes the call order, so each step sees what earlier steps wrote, and every method catches its
' own errors and shows them in a message box.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports MINETRA.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONSTANTES
Imports LORVAVEX.ESPIRIT.CALCULO.STORE
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports POCO = LORVAVEX.ESPIRIT.CALCULO.SQL.POCO
''' <summary>
''' Extends CLS_PELRIRIO with settlement versions of payroll concept calculations. The methods pass
''' results to one another through the concept, annual and balance collections handed to each call,
''' and read shared settings from gPARAMS02.
''' </summary>
Public Class CLS_PELRIRIO_fin
    Inherits CLS_PELRIRIO
    Dim OPERACION As String
    ''' <summary>
    ''' Prices overtime concepts 10 and 11 and the related concepts 17 and 18, and splits each into
    ''' exempt and taxable parts. 10, 17 and 18 draw on one exemption ceiling in that sequence: EX10
    ''' is taken first, 17 gets what EX10 leaves, and 18 gets what EX10 and EX17 leave, so the
    ''' blocks must stay in this order. PGR1 is added to, never assigned, so it carries whatever
    ''' earlier steps left in it.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are cleared next, so an uncaptured 10 or 11 ends at zero,
                ' while an uncaptured 17 or 18 keeps whatever Total it already had.
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                'AQUI INICIA EL PROCESO 
                'POR DEFAULT
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Periodo doubles the exemption ceiling when 10's Cap1 is 9 or more: Cap1 = 4
                ' gives 1 and Cap1 = 12 gives 2. The same value also scales the ceilings used for
                ' 17 and 18 below.
                Dim Periodo As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim SueldoMin1 As Double
                Dim TotalExento As Double
                If .Item("10").Capturado = True Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 is read as a count of hours: the daily wage over 8 is the hourly
                        ' rate, doubled. A wage of 400 and Cap1 5 give 400 / 8 × 2 × 5 = 500. With
                        ' only Cap2 set, Cap2 is the amount itself; with both set, neither branch
                        ' applies and Total stays at the zero set above.
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2

                    ' The daily basis is UMA_Diario when the concept is flagged Exento_UMA, else
                    ' SalarioMinimoDf, and the ceiling is five of those days per Periodo. A basis
                    ' of 250 with Periodo 1 gives 1250.
                    SueldoMin1 = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TotalExento = SueldoMin1 * 5 * Periodo
                    ' A daily wage at or below the basis makes the whole amount exempt and adds
                    ' nothing to PGR1.
                    If TRABAJADOR.SueldoDiario <= SueldoMin1 Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the basis, half the amount is exempt up to the ceiling and the
                        ' rest is taxable. A total of 500 with ceiling 1250 has a half of 250, so
                        ' EX10 = 250 and PGR1 gains 250. A total of 3000 has a half of 1500, above
                        ' 1250, so EX10 = 1250 and PGR1 gains 1750.
                        If .Item("10").Total / 2 <= TotalExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = TotalExento
                            .Item("PGR1").Total += .Item("10").Total - TotalExento
                            .Item("10").Exento = TotalExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Concept 11 is paid at three times the hourly rate and is wholly taxable with no
                ' ceiling test. A wage of 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300, all added to
                ' PGR1.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike 10, Cap1 for 17 multiplies the full daily wage rather than an
                        ' hourly rate: a wage of 400 and Cap1 1 give 800.
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    SueldoMin1 = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TotalExento = SueldoMin1 * 5 * Periodo
                    If TRABAJADOR.SueldoDiario <= SueldoMin1 Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' EX10 is counted against the same ceiling, so 17 gets only what 10 left.
                        ' With ceiling 1250, EX10 250 and a 17 total of 2400, 1200 + 250 exceeds
                        ' 1250, so EX17 = 1250 − 250 = 1000 and PGR1 gains 2400 − 1000 = 1400.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= TotalExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = TotalExento - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = TotalExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    SueldoMin1 = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TotalExento = SueldoMin1 * 5 * Periodo
                    If TRABAJADOR.SueldoDiario <= SueldoMin1 Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Both EX10 and EX17 are charged before 18. Continuing the figures above,
                        ' EX10 250 plus EX17 1000 fill the 1250 ceiling, so any 18 amount takes
                        ' the else branch with an exemption of 0.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= TotalExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = TotalExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = TotalExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' In the branch above the basis, a remainder of zero or less is stored in
                        ' EX18 as 0.01, as in the example above; 18's own Exento and Gravado keep
                        ' the figures computed before this adjustment.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium 19 from one of three inputs, checked in the order Cap3, Cap2,
    ''' Cap1. Cap3 is a ready amount; Cap2 and Cap1 are numbers of Sundays priced at the daily wage
    ''' times PrimaDominical, and the Cap1 path also honours exclusion lists and rest days. In each
    ''' path the exempt part is the daily basis times the Sunday count, the excess goes to PGR1, and
    ''' EX19 is then added to the running exempt total EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                Dim DiasVigentes As Double = mCONCEPTOS.Item("DVIG").Total
                Dim DiasAusentismos As Double = mCONCEPTOS.Item("DAUS").Total

                Dim mSueldoMin As Double
                ' The block runs when any of the three inputs is non-zero, whether or not
                ' Capturado is set.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or mCONCEPTOS.Item("19").Capturado = True Then
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        mSueldoMin = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With a Cap3 amount, the Sunday count for the ceiling comes from Cap2.
                        ' Cap3 1000, Cap2 2 and basis 250 give a ceiling of 500, so EX19 = 500 and
                        ' PGR1 gains 500. With Cap2 at 0 the ceiling is 0 and the whole amount is
                        ' taxable.
                        If .Item("19").Total > (mSueldoMin * .Item("19").Cap2) Then
                            .Item("EX19").Total = (mSueldoMin * .Item("19").Cap2)
                            .Item("PGR1").Total += .Item("19").Total - (mSueldoMin * .Item("19").Cap2)
                            .Item("19").Exento = mSueldoMin * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap2 <> 0 Then
                        ' PrimaDominical is applied as a fraction of the daily wage per Sunday.
                        ' Cap2 2, a wage of 400 and PrimaDominical 0.25 give 200, which is under a
                        ' 500 ceiling at basis 250, so all 200 is exempt.
                        .Item("19").Total = (.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        mSueldoMin = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (mSueldoMin * .Item("19").Cap2) Then
                            .Item("EX19").Total = mSueldoMin * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mSueldoMin * .Item("19").Cap2)
                            .Item("19").Exento = mSueldoMin * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr returns the position of the worker's value inside each parameter
                        ' list, and under Option Strict Off any non-zero position counts as True.
                        ' A match in the type, department or position list leaves the function,
                        ' and so does a first or second rest day equal to DOMINGO; in those exits
                        ' 19 keeps its earlier Total and EXEN is not increased.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) Then Exit Function

                        'VERIFICA QUE NO SEA DESCANSO EL DIA DOMINGO 
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        mSueldoMin = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same split as above with Cap1 as the Sunday count: Cap1 3, a wage of 800
                        ' and PrimaDominical 0.25 give 600 against a ceiling of 3 × 250 = 750, so
                        ' all of it is exempt.
                        If .Item("19").Total > (mSueldoMin * .Item("19").Cap1) Then
                            .Item("EX19").Total = (mSueldoMin * .Item("19").Cap1)
                            .Item("PGR1").Total += .Item("19").Total - (mSueldoMin * .Item("19").Cap1)
                            .Item("19").Exento = mSueldoMin * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
                ' This addition runs after the whole block, so when none of the inputs is set,
                ' whatever EX19 already held is still added to EXEN.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes proportional vacation pay 20A and records the vacation days in DVAC. A captured
    ''' entry uses Cap1 days times the daily wage or the Cap2 amount. Otherwise, for any settlement
    ''' key other than F09, the annual entitlement is prorated over the days since the last
    ''' anniversary, and for F09 the days come from a factor table by years of service. The days are
    ''' then handed to concept 21 unless 21 already has its own input, so this must run before the
    ''' vacation-premium step.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS

            Try
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    ' Vacation pay is wholly taxable here: each of the three branches sets Exento
                    ' to 0.
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim mDescansoV As Integer
                        Dim dFechaAni As Date
                        Dim mCap1 As Double = 0

                        ' The counting period starts at the last anniversary of the hire date;
                        ' when the leaving date falls before that anniversary, the start moves
                        ' back one year so it precedes the leaving date.
                        dFechaAni = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < dFechaAni Then dFechaAni = DateAdd(DateInterval.Year, -1, dFechaAni)

                        ' The +1 counts both ends. For 92 days since the anniversary and
                        ' PrestacionVacaciones 12, the days are 12 / 365 × 92 = 3.02, and at a
                        ' wage of 400 the total is 1209.86. Cap1 keeps the fractional days.
                        mDescansoV = DateDiff(DateInterval.Day, dFechaAni, mFINIQUITO.FechaBaja) + 1
                        Dim dVacac As Double = TRABAJADOR.PrestacionVacaciones / 365
                        Dim mDiasProporcion As Integer = mDescansoV
                        mCap1 += (dVacac * mDiasProporcion)

                        Dim mTotal As Double = mCap1 * TRABAJADOR.SueldoDiario
                        Dim dPrimaVacac As Double = .Item("20A").Total * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                        .Item("20A").Cap1 = mCap1
                        .Item("20A").Total = mTotal
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ' Clearing 21's Cap1 and Capturado here lets the hand-off at the end
                        ' reseed 21 with these new vacation days instead of an earlier count.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim mAnioNacimiento As Integer
                        ' Years of service from the inclusive day count over 365, with a floor of
                        ' 1. The quotient is stored in an Integer, which rounds it on assignment:
                        ' 700 days give 1.92, stored as 2, and 500 days give 1.37, stored as 1.
                        mAnioNacimiento = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mAnioNacimiento = mAnioNacimiento / 365
                        mAnioNacimiento = Decimal.Truncate(mAnioNacimiento)
                        mAnioNacimiento = IIf(mAnioNacimiento <= 0, 1, mAnioNacimiento)
                        Dim mCap1 As Double = 0

                        Dim dtFactoresDiferentes As DataTable
                        ' The factor table is queried by company, the fixed keys SAE and SA, and
                        ' the year count; the first row's VACACIONES_DIF is used, with DBNull read
                        ' as 0. If no table comes back, the days and total stay 0; an empty table
                        ' makes Rows(0) throw, which ends in the error message.
                        dtFactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAnioNacimiento)
                        If dtFactoresDiferentes IsNot Nothing Then
                            Dim drFactoresDiferentes As DataRow
                            drFactoresDiferentes = dtFactoresDiferentes.Rows(0)
                            mCap1 = IIf(Not IsDBNull(drFactoresDiferentes.Item("VACACIONES_DIF")), drFactoresDiferentes.Item("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = mCap1
                        .Item("20A").Total = mCap1 * TRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                ' DVAC receives 20A's Cap1 from whichever branch ran, so later day totals include
                ' the vacation days.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' When 21 has neither a Cap3 nor a captured flag, it takes the vacation days as
                ' Cap1 and is marked captured, so the vacation-premium step prices the premium on
                ' exactly these days. A 21 with its own input is left alone.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With


    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional vacation-premium routines. A captured 21, or
    ''' one with a Cap3, first gets the worker's f_pvaca in Cap2 before the captured routine runs;
    ''' p_20A_VacacionesProporcion can set this flag and so send 21 down the captured path.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) 'ok
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = TRABAJADOR.f_pvaca
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the year-end bonus 30 from captured input, from the days in the current calendar
    ''' year, or, for settlement key F09, from the AGUINALDO_DIF factor. The exemption is 30 days of
    ''' the daily basis minus what EX30 has already exempted this year, and anything above it is
    ''' added to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) 'ok
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
        Try
            ' A captured 30 uses Cap1 as days at the daily wage, else Cap2 as an amount, else 0.
            If Conceptos.Item("30").Capturado = True Then
                If Conceptos.Item("30").Cap1 <> 0 Then
                    Conceptos.Item("30").Total = TRABAJADOR.SueldoDiario * Conceptos.Item("30").Cap1
                ElseIf Conceptos.Item("30").Cap2 <> 0 Then
                    Conceptos.Item("30").Total = Conceptos.Item("30").Cap2
                Else
                    Conceptos.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The bonus year starts on 1 January of the leaving date's year. Day and month
                    ' are both 01, so parsing the string does not depend on the date order of the
                    ' regional settings.
                    Dim dFechaIni As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' A worker hired during the year counts from the hire date instead of 1
                    ' January.
                    If mFINIQUITO.FechaIngreso >= dFechaIni Then dFechaIni = mFINIQUITO.FechaIngreso
                    Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos
                    Dim mCriterio As String
                    Dim mCuentaAusentismo As Integer
                    If dtAusentismos IsNot Nothing Then
                        ' DataTable.Select takes dates between # signs in month/day/year form,
                        ' hence the fixed MM/dd/yyyy format. Absences of types F, P, X and S
                        ' inside the window are counted; without an absence table the count stays
                        ' 0.
                        mCriterio = "(fecha_ausentismo>=#" & Format(dFechaIni, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                    "(tipo_ausentismo IN ('F','P','X','S'))"
                        mCuentaAusentismo = (dtAusentismos.Select(mCriterio)).Length
                    End If

                    Dim mDescansoA As Integer
                    ' Days run from the start date to the leaving date, minus absences of types F,
                    ' P, X and S.
                    mDescansoA = DateDiff(DateInterval.Day, dFechaIni, mFINIQUITO.FechaBaja)
                    mDescansoA = mDescansoA - mCuentaAusentismo
                    ' Leaving before the start date gives 0 days; otherwise the last day is added.
                    If mFINIQUITO.FechaBaja >= dFechaIni Then mDescansoA = mDescansoA + 1 Else mDescansoA = 0

                    ' Example: 1 Jan to 31 Mar is 89 days apart; with 2 absences that is 87, plus
                    ' the last day 88. At 15 bonus days a year, 15 / 365 × 88 = 3.62 days, and at a
                    ' daily wage of 400 that is 1446.58.
                    Dim dAguinal As Double = TRABAJADOR.PrestacionAguinaldo / 365
                    Dim mDiasProporcion As Integer = mDescansoA
                    Dim mTotal As Double = dAguinal * mDiasProporcion * TRABAJADOR.SueldoDiario
                    ' Cap1 keeps the unrounded bonus days, so Total equals Cap1 times the daily
                    ' wage.
                    Conceptos.Item("30").Cap1 = dAguinal * mDiasProporcion
                    Conceptos.Item("30").Total = mTotal
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim mAnioNacimiento As Integer
                    ' Years are derived and clamped as in p_20A_VacacionesProporcion; here mCap1
                    ' is an Integer, so a fractional AGUINALDO_DIF is rounded on assignment before
                    ' it is priced.
                    mAnioNacimiento = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mAnioNacimiento = mAnioNacimiento / 365
                    mAnioNacimiento = Decimal.Truncate(mAnioNacimiento)
                    mAnioNacimiento = IIf(mAnioNacimiento <= 0, 1, mAnioNacimiento)
                    Dim mCap1 As Integer = 0

                    Dim dtFactoresDiferentes As DataTable
                    dtFactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAnioNacimiento)
                    If dtFactoresDiferentes IsNot Nothing Then
                        Dim drFactoresDiferentes As DataRow
                        drFactoresDiferentes = dtFactoresDiferentes.Rows(0)
                        mCap1 = IIf(Not IsDBNull(drFactoresDiferentes.Item("AGUINALDO_DIF")), drFactoresDiferentes.Item("AGUINALDO_DIF"), 0)
                    End If
                    Conceptos.Item("30").Cap1 = mCap1
                    Conceptos.Item("30").Total = mCap1 * TRABAJADOR.SueldoDiario
                End If
            End If
            Dim mTopeExento As Double
            ' A basis of 250 gives a yearly ceiling of 7500; with 2000 already exempted this year,
            ' 5500 remain. A bonus of 1446.58 fits, so it is all exempt and PGR2 gains 0; a bonus
            ' of 8000 gives EX30 = 5500 and PGR2 gains 2500. A negative remainder is raised to 0,
            ' making the whole bonus taxable.
            mTopeExento = IIf(Conceptos.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mTopeExento = mTopeExento - mANUALES.Item("EX30").AcumuladoAnual
            mTopeExento = IIf(mTopeExento < 0, 0, mTopeExento)
            If Conceptos.Item("30").Total > mTopeExento Then
                Conceptos.Item("EX30").Total = mTopeExento
                Conceptos.Item("PGR2").Total += Conceptos.Item("30").Total - Conceptos.Item("EX30").Total
                Conceptos.Item("30").Exento = mTopeExento
                Conceptos.Item("30").Gravado = Conceptos.Item("30").Total - Conceptos.Item("30").Exento
            Else
                Conceptos.Item("EX30").Total = Conceptos.Item("30").Total
                Conceptos.Item("PGR2").Total += Conceptos.Item("30").Total - Conceptos.Item("EX30").Total
                Conceptos.Item("30").Exento = Conceptos.Item("30").Total
                Conceptos.Item("30").Gravado = Conceptos.Item("30").Total - Conceptos.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the indemnity 32 without splitting it into exempt and taxable parts. Outside key
    ''' F05, a captured entry wins; otherwise the first non-zero settlement field is used in the
    ''' order AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, AntiguedadDias, priced at the
    ''' daily wage, with Cap1 recording the days. Under F05 the captured flag is not consulted and
    ''' Cap3 takes the place of the daily wage. When all four fields are zero, 32 keeps its earlier
    ''' values.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) 'OK
        Try
            Dim INDEMNIZACION As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            If INDEMNIZACION.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If INDEMNIZACION.Cap1 <> 0 Then
                    INDEMNIZACION.Total = INDEMNIZACION.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf INDEMNIZACION.Cap2 <> 0 Then
                    INDEMNIZACION.Total = INDEMNIZACION.Cap2
                Else
                    INDEMNIZACION.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' A fixed amount is stored as is and converted back to days for Cap1: 12000 at
                    ' a wage of 400 is 30 days.
                    INDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    INDEMNIZACION.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days each: 3 months give Cap1 90 and, at a wage of 400, a
                    ' total of 36000.
                    INDEMNIZACION.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    INDEMNIZACION.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    INDEMNIZACION.Cap1 = mFINIQUITO.IndeminizacionDias
                    INDEMNIZACION.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    INDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadDias
                    INDEMNIZACION.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' Under F05, Cap3 is the per-day rate, used both to turn an amount into days
                    ' and to price days.
                    INDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMonto / INDEMNIZACION.Cap3
                    INDEMNIZACION.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    INDEMNIZACION.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    INDEMNIZACION.Total = (mFINIQUITO.IndemnizacionMeses * 30) * INDEMNIZACION.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    INDEMNIZACION.Cap1 = mFINIQUITO.IndeminizacionDias
                    INDEMNIZACION.Total = mFINIQUITO.IndeminizacionDias * INDEMNIZACION.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    INDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadDias
                    INDEMNIZACION.Total = mFINIQUITO.AntiguedadDias * INDEMNIZACION.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year indemnity 32A. A captured entry uses Cap1 days at the daily
    ''' wage or the Cap2 amount. Otherwise it is derived for settlement key F03 and for workers with
    ''' Antiguedad of 15 or more; if neither holds, 32A keeps its earlier Total. The result is then
    ''' marked wholly taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) 'OK
        Try
            Dim SueldoMinimo As Double
            SueldoMinimo = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("32A").Capturado = True Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim DiasIndemnizacion As Double
                    DiasIndemnizacion = mFINIQUITO.AntiguedadDias
                    DiasIndemnizacion = DiasIndemnizacion / 365
                    ' Years of service are AntiguedadDias / 365, rounded up to the next whole year
                    ' when the fraction is 0.49 or more and left fractional otherwise: 2010 days
                    ' give 5.51, raised to 6, and 1935 days give 5.30, kept as 5.30.
                    If (DiasIndemnizacion - Decimal.Truncate(DiasIndemnizacion)) >= 0.49 Then
                        DiasIndemnizacion = Decimal.Truncate(DiasIndemnizacion) + 1
                    Else
                        DiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                    End If

                    ' Cap1 is that year figure multiplied by Antiguedad × 365, and the total
                    ' prices Cap1 at the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                ' This test is separate from the F03 test, so an F03 settlement with Antiguedad of
                ' 15 or more runs the same calculation twice with the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Dim DiasIndemnizacion As Double
                    DiasIndemnizacion = mFINIQUITO.AntiguedadDias
                    DiasIndemnizacion = DiasIndemnizacion / 365
                    If (DiasIndemnizacion - Decimal.Truncate(DiasIndemnizacion)) >= 0.49 Then
                        DiasIndemnizacion = Decimal.Truncate(DiasIndemnizacion) + 1
                    Else
                        DiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
            End If

            ' Exento is cleared even for a captured 32A, so the whole amount counts as taxable
            ' here.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 32B is paid as its Cap1 amount; an uncaptured one is left untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'OK
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seniority premium 33 on a daily base limited to twice the daily basis
    ''' (UMA_Diario when AplicaUma is SI, else SalarioMinimoDf). A captured Cap1 is a day count at
    ''' that base and Cap2 a ready amount. Without capture it is derived only for key F03, as
    ''' Antiguedad × PrimaAntiguedad days at the base. A basis of 250 gives a limit of 500, so a
    ''' wage of 600 is cut to 500, and PrimaAntiguedad 12 with Antiguedad 5 give 500 × 12 × 5 =
    ''' 30000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) 'OK
        Try

            Dim SueldoMinimo As Double
            SueldoMinimo = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (SueldoMinimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SueldoMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                ' Uncaptured settlements with any key other than F03 leave 33 as it was.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim Antiguedad As Double
                    Antiguedad = mFINIQUITO.Antiguedad
                    If mTRABAJADOR.SueldoDiario > (SueldoMinimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = Antiguedad
                        mCONCEPTOS.Item("33").Total = ((SueldoMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * Antiguedad

                    Else
                        mCONCEPTOS.Item("33").Cap1 = Antiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B is paid as its captured Cap1 and is wholly taxable. Whatever Total 40B holds,
    ''' including a value written by p_41C_PREMIO_ASISTENCIA_CC_FIN_, is added to PGR1 even when it
    ''' is not captured, so each call adds it again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("40B").Capturado = True Then .Item("40B").Total = .Item("40B").Cap1

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus 41A: a captured Cap2 amount takes priority over Cap1, and the result is
    ''' copied to 53E. The full Total, captured or not, is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41C prices Cap1 days at the daily wage and copies the amount into 40B as a fully
    ''' taxable item; 41C's own Total is then added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays out the worker's savings fund 44 as a fully exempt amount. A captured entry takes the
    ''' first non-zero of Cap1, Cap2, Cap3. Otherwise the amount is the balance of 54 plus this
    ''' settlement's 42: a balance of 5000 and 42 of 300 give 5300, all exempt. EX44 is assigned
    ''' here rather than added to, so this must run before p_44A_LiquidacionFondoAhorroEmpresa,
    ''' which adds its exemption on top.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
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
                    ' Without a 54 balance, Total and Exento keep their earlier values and only 42
                    ' is added to them.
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
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company side of the savings fund, built like 44 from the 54A balance plus 42. EX44 is
    ''' increased here rather than set, so the two exemptions combine: 5300 from 44 and 5300 from
    ''' 44A leave EX44 at 10600.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes grocery vouchers 45 and their exemption. The day count prefers DNOM over DVIG when
    ''' DNOM is set, then adds SEPD and DPEND, and the monthly ceiling is the daily basis times
    ''' those days. The amount is the captured Cap1, or the daily wage × days × a voucher rate
    ''' chosen by worker type. When Cap2 is 0, the exempt part is set against the month's
    ''' accumulated 45, written to EX49 and 49, added to EXEN, and the rest of 45 goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'OK
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            Dim TrabajadorVigenteActual As Boolean
            Dim TrabajadorVigenteMesAnterior As Boolean
            Dim DiasValeDespensa As Integer
            TrabajadorVigenteMesAnterior = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            TrabajadorVigenteActual = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            ' DVIG 10 with DNOM 0 gives 10 days; DVIG 10 with DNOM 12 gives 12; both at 0 leave
            ' the count at 0 before SEPD and DPEND are added. The Integer count rounds any
            ' fractional day totals.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                DiasValeDespensa = CONCEPTOS.Item("DVIG").Total
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                DiasValeDespensa = CONCEPTOS.Item("DNOM").Total
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                DiasValeDespensa = CONCEPTOS.Item("DNOM").Total
            End If
            DiasValeDespensa += CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            ' A basis of 250 gives 7500 for 30 days, scaled to 3750 for 15 voucher days.
            Dim TopeMensual As Double = CDbl(IIf(CONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            TopeMensual = (TopeMensual / 30) * DiasValeDespensa
            Dim mTotal As Double = 0
            CONCEPTOS.Item("45").Total = mTotal
            If CONCEPTOS.Item("45").Capturado Then
                mTotal = CONCEPTOS.Item("45").Cap1
            Else
                Dim ProporcionValeDespensa As Double

                ' Worker types beginning with S use ValesDespensaSp and all others
                ' ValesDespensaCp. A wage of 400, 15 days and a rate of 0.1 give 600.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ProporcionValeDespensa = gPARAMS02.ValesDespensaSp
                Else
                    ProporcionValeDespensa = gPARAMS02.ValesDespensaCp
                End If
                mTotal = TRABAJADOR.SueldoDiario * DiasValeDespensa * ProporcionValeDespensa
            End If
            CONCEPTOS.Item("45").Total = mTotal
            ' A non-zero Cap2 skips the ceiling, rounding and exemption, leaving 49, EX49, EXEN
            ' and PGR1 unchanged.
            If mTotal <> 0 And CONCEPTOS.Item("45").Cap2 = 0 Then
                If TopeMensual > 0 Then
                    If (mTotal + mANUALES.Item("45").AcumuladoMensual) > TopeMensual Then
                        mTotal = TopeMensual
                    End If
                End If
                ' Rounds mTotal to a whole number, with exactly .5 going down: 412.5 becomes 412
                ' and 412.51 becomes 413. The rounded local value is not written back; 45 keeps
                ' the amount stored just before this block.
                If mTotal - Decimal.Truncate(mTotal) > 0.5 Then
                    mTotal = Decimal.Truncate(mTotal) + 1
                Else
                    mTotal = Decimal.Truncate(mTotal)
                End If
                Dim TotalExento As Double
                ' The exempt part is the full amount while it plus the month's accumulated 45 fits
                ' under the ceiling; otherwise it is what the month's accumulated 45 leaves of the
                ' ceiling, never below zero. The exemption is recorded under EX49 and 49, while
                ' PGR1 gets 45's total minus it.
                TotalExento = IIf(CONCEPTOS.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= TopeMensual, CONCEPTOS.Item("45").Total, Math.Max(TopeMensual - mANUALES.Item("45").AcumuladoMensual, 0))
                CONCEPTOS.Item("EX49").Total = TotalExento
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
                CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("45").Total - CONCEPTOS.Item("EX49").Total)
                CONCEPTOS.Item("49").Exento = TotalExento
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the voucher complement 45A as a fully taxable amount. It is paid only when
    ''' captured: Cap2 is a ready amount, while Cap1 is a monthly amount prorated over the current
    ''' days and capped at 30 days of the daily basis. Cap1 900 over 20 days gives 600, and a basis
    ''' of 250 gives a cap of 7500. An uncaptured 45A stays at the zero set on entry.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0
                TRABAJADOR.LoadKardexBasico()
                Dim mDiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim mDiasActuales As Double
                ' Current days are worked, vacation, seventh and pending days, less absences, plus
                ' DIASO days: 12 + 3 + 2 + 0 − 1 + 1 = 17.
                mDiasActuales = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
                mDiasActuales = mDiasActuales - CONCEPTOS.Item("DAUS").Total
                mDiasActuales = mDiasActuales + CONCEPTOS.Item("DIASO").Total
                Dim mDiasAcumulados As Double
                mDiasAcumulados = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                mDiasAcumulados = mDiasAcumulados - ANUALES.Item("DAUS").AcumuladoMensual
                mDiasAcumulados = mDiasAcumulados + ANUALES.Item("DIASO").AcumuladoMensual


                ' The cap is rounded to whole currency units before use.
                Dim mTopeMensual As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mTopeMensual = Math.Round(mTopeMensual, 0)

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = CDbl(.Item("45A").Cap1) / 30 * mDiasActuales
                        If .Item("45A").Total > mTopeMensual Then .Item("45A").Total = mTopeMensual
                    End If
                End If
                ' The Total, zero or not, is added to PGR1 as taxable.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-box payout 49Y: the captured Cap1, else the balance of 64 when that balance exists;
    ''' otherwise 49Y is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
                    .Total = .Cap1

                Else
                    If mSALDOS.Item("64") IsNot Nothing Then .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Interest 49Z is set only from a captured Cap1; no balance is consulted.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then .Total = .Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes monthly income tax for the settlement. The taxable base is this settlement's PGR1
    ''' plus the PGR1 already accumulated this month, unless PGR1 is captured, in which case its
    ''' Cap1 alone is the base. Tax and credit come from tables looked up by that base, each reduced
    ''' by the IMP1 and CRED already accumulated this month. A positive difference becomes 51;
    ''' otherwise it is prorated by days into 51A. Captured 51 or 51A override the result at the
    ''' end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            '------------------------------------------------
            'CALCULO DEL ISR
            TRABAJADOR = mTRABAJADOR
            Dim TABLA As CLS_TABLAS_IMPUESTOS
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Periodos1 As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                Dim LimInferior As Double
                Dim CuotaFija As Double
                Dim TasaSobreExc As Double
                Dim ImpMarginal As Double
                Dim Credito As Double
                Dim ISR As Double
                Dim BaseGravada As Double
                ' Days used to prorate a negative result: worked, vacation, seventh and pending
                ' days.
                Dim DiasVigentes As Double = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total

                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseGravada = .Item("PGR1").Total
                Else
                    BaseGravada = .Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual
                End If
                Dim TABLA_ISR As CLS_TABLAS_IMPUESTOS
                TABLA_ISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravada)
                Dim TABLA_SUBS As CLS_TABLAS_IMPUESTOS
                TABLA_SUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravada)
                Dim TABLA_CRED As CLS_TABLAS_IMPUESTOS
                TABLA_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravada)
                If .Item("IMP1").Capturado = True Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    LimInferior = TABLA_ISR.LimiteInferior
                    CuotaFija = TABLA_ISR.CuotaFija
                    TasaSobreExc = (TABLA_ISR.Excedente) / 100
                    ' Tax is the fixed quota plus the rate, given in percent, on the excess over
                    ' the lower limit. Base 10000, limit 8000, rate 20 and quota 500 give 2000 ×
                    ' 0.20 + 500 = 900; with 300 already withheld this month, IMP1 is 600.
                    ImpMarginal = ((BaseGravada - LimInferior) * TasaSobreExc) + CuotaFija
                    .Item("IMP1").Total = ImpMarginal - ANUALES.Item("IMP1").AcumuladoMensual
                End If
                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    ' The credit is table 115's fixed quota for the base, less the CRED already
                    ' applied this month.
                    Credito = TABLA_CRED.CuotaFija
                    .Item("CRED").Total = Credito - ANUALES.Item("CRED").AcumuladoMensual
                End If
                ISR = .Item("IMP1").Total - .Item("CRED").Total
                If ISR > 0 Then
                    .Item("51").Total = ISR
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    ' A zero or negative result is spread over the days: −150 with 15 days gives
                    ' −150 / 30 × 15 = −75 in 51A, and 51 is 0.
                    ISR = ISR / 30
                    ISR = ISR * DiasVigentes
                    .Item("51A").Total = ISR
                End If
                ' A negative IMP1, as when this month's accumulated tax exceeds the tax on the
                ' base, moves its absolute value to 800 and clears both 51 and 51A.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = .Item("IMP1").Total * (-1)
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                'CORRECCION CONSOLIDADO
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                ' Applied after 51, so when both are captured 51A's value stands and 51 is zeroed.
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 53 mirrors the voucher amount 45, using 0 when 45 is negative, unless 53 is
    ''' captured, in which case its Cap1 is used.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the savings fund 54B. A captured entry takes the first non-zero of Cap1, Cap2, Cap3.
    ''' Otherwise, when a 54 balance exists, the amount is the 54 balance, plus the 54A balance when
    ''' present, plus twice 42, minus what 54B has accumulated this year: balances of 5000 and 5000,
    ''' 42 of 300 and 1000 already returned give 9600. With no 54 balance, 54B is left as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Antiguedad holds 54B's annual accumulation, which is subtracted from the refund
            ' below.
            Dim Antiguedad As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = (mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (Conceptos.Item("42").Total * 2)) - Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues 58, reset to 0 on entry. A captured Cap1 wins. Otherwise dues are charged only
    ''' when DVIG is non-zero and CategoriaFactor is S: the CuotaSindicalMonto parameter when it is
    ''' non-zero, else 3% of the daily wage for DVIG + DPEND − DAUS days. A wage of 400 over 15 days
    ''' gives 12 × 15 = 180.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim mCONCEPTOS_58 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            Dim SueldoMin As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCONCEPTOS_58.Item("58").Total = 0
            If mCONCEPTOS_58.Item("58").Capturado Then
                mCONCEPTOS_58.Item("58").Total = mCONCEPTOS_58.Item("58").Cap1
            ElseIf mCONCEPTOS_58.Item("DVIG").Total <> 0 Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    mCONCEPTOS_58.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Exit Function
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    Dim mDiasVigente As Double = mCONCEPTOS_58.Item("DVIG").Total + mCONCEPTOS_58.Item("DPEND").Total - mCONCEPTOS_58.Item("DAUS").Total
                    mCONCEPTOS_58.Item("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * mDiasVigente
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58A applies only to company keys 009 and 012, category S and at least one payroll
    ''' day. A captured Cap1 is used as is; otherwise 58A tops the month up to 69: with 30 already
    ''' charged it is 39, and at 69 or more it keeps its earlier Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then

                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as 58A with a monthly target of 5: with 2 already charged, 58B is 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is charged only when 56 is non-zero in this settlement; otherwise it is 0. A
    ''' captured Cap1 returns at once. Otherwise it tops the two-month accumulation up to
    ''' PolizaSeguroInfonavit: a policy of 15 with 10 charged gives 5, and 15 or more charged gives
    ''' 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        .Item("66").Total = .Item("66").Cap1
                        Exit Function
                    End If
                    If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
                    Else
                        .Item("66").Total = 0
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CALCULO DEL NUMERO DE DIAS DE INCAPACIDAD ENFERMEDAD GENERAL
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim FechaHastaInca As Date
                Dim FechaDesdeInca As Date
                Dim dtAusentismos As DataTable
                Dim mCriterio As String
                Dim mCuentaAusentismo As Integer = 0

                If CONCEPTOS.Item("DINCAP").Capturado = True Then
                    CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaDesdeInca = PERIODO.FechaCorteInicial
                        FechaHastaInca = PERIODO.FechaCorteFinal
                    Else
                        FechaDesdeInca = PERIODO.FechaInicial
                        FechaHastaInca = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FechaDesdeInca And TRABAJADOR.FechaUltimoMov <= FechaHastaInca Then FechaDesdeInca = TRABAJADOR.FechaUltimoMov
                    dtAusentismos = TRABAJADOR.GetAusentismos

                    If dtAusentismos IsNot Nothing Then
                        ' Dates go into the Select filter between # signs in month/day/year form;
                        ' without an absence table the count stays 0.
                        mCriterio = "(fecha_ausentismo>=#" & Format(FechaDesdeInca, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(FechaHastaInca, "MM/dd/yyyy") & "#) AND " & _
                                    "(tipo_ausentismo IN ('I'))"
                        mCuentaAusentismo = (dtAusentismos.Select(mCriterio)).Length
                    End If

                    CONCEPTOS.Item("DINCAP").Total = mCuentaAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unexcused absence days DIASF when PagoVigencia is NO. The count is the number of rows
    ''' in the global faults table whose cve146 equals the worker key, with single quotes doubled so
    ''' a quote in the key stays part of the literal. Payroll type 1 is limited to 6 days. Cap1 and
    ''' Total both receive the count; with PagoVigencia other than NO and no capture, DIASF is left
    ''' as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim Condicion As String

                Dim FechaDesdeAusen As Date
                Dim FechaHastaAusen As Date
                Dim DiasFaltaI As Integer = 0

                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaDesdeAusen = PERIODO.FechaCorteInicial
                            FechaHastaAusen = PERIODO.FechaCorteFinal
                        Else
                            FechaDesdeAusen = PERIODO.FechaInicial
                            FechaHastaAusen = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FechaDesdeAusen And TRABAJADOR.FechaUltimoMov <= FechaHastaAusen Then FechaDesdeAusen = TRABAJADOR.FechaUltimoMov
                        Condicion = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                        DiasFaltaI = MOD_TABLAS.gdtFALTAS.Select(Condicion).Length

                        If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltaI > 6 Then DiasFaltaI = 6
                        .Item("DIASF").Cap1 = DiasFaltaI
                        .Item("DIASF").Total = DiasFaltaI

                    End If


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the worked days DVIG. A non-zero or captured Cap1 is taken directly. Otherwise DVIG is
    ''' DiasTrabajados minus the vacation days DVAC, so DVAC must be set first. With PagoConfianza
    ''' on, a worker type other than SA and a month-end period, days are limited to 15 in periods of
    ''' 15 days or more: 16 worked with 3 vacation days gives 15 − 3 = 12. Negative results become
    ''' 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'OK
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin = True Then
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the cut-off dates into DAUS and
    ''' subtracts them from DVIG, floored at 0. DVIG must already be set, and each further call
    ''' subtracts the count again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            Dim Condicion As String
            Dim FechaAuxD As Date
            Dim FechaAuxH As Date
            Dim FechaDesdeAusen As Date
            Dim FechaHastaAusen As Date
            Dim DisI As Integer

            ' mes is the month before the cut-off end, wrapping month 1 to month 12 of the
            ' previous year.
            Dim mes As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim AnioI As Integer = PERIODO.FechaCorteFinal.Year.ToString
            If mes <= 0 Then
                mes = 12
                AnioI = AnioI - 1
            End If

            FechaAuxD = "23/" & mes & "/" & AnioI
            FechaAuxH = "22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString
            Dim dtAusentismos As DataTable
            Dim mCriterio As String
            Dim mCuentaAusentismo As Integer
            dtAusentismos = TRABAJADOR.GetAusentismos
            If dtAusentismos IsNot Nothing Then
                mCriterio = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mCuentaAusentismo = (dtAusentismos.Select(mCriterio)).Length
            End If

            With CONCEPTOS
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = mCuentaAusentismo
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay TOTA (PERC − DEDU) to whole units and books the difference as REDO inside
    ''' DEDU, so PERC − DEDU still equals TOTA. Net 1234.56 rounds to 1235, REDO is −0.44 and DEDU
    ''' falls by 0.44. Math.Round sends an exact .5 to the even neighbour, so 1234.5 gives 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim snRedondeo As Double
                Dim Redondeo As Double

                snRedondeo = Math.Round(.Item("TOTA").Total, 0)
                Redondeo = .Item("TOTA").Total - snRedondeo
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = snRedondeo
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so its failures are reported under this method's name.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed sequence: day counters, then earnings,
    ''' then totals of earnings, exemptions and taxable pay, then deductions and tax, and finally
    ''' provisions, totals and net-pay steps. Each step reads what earlier ones stored in
    ''' mCONCEPTOS. LiqPrestamos is passed only to the deduction step. A failure that escapes a step
    ''' stops the remaining ones and shows a single message.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters run first, ahead of every earnings step, with vacation days counted
            ' before worked days.
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        '003 INCAPACIDAD ENFERMEDAD GENERAL
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  '006 DIAS RETARDO 
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               '008 DIAS SUSPENDIDO
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                 '008.1 DIAS DE NOMINA
            ' The seventh-day count runs only for periods whose Categoria is SEMANAL.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      '009 SEPTIMO DIA
            'LIQUIDACIÓN INDIVIDUAL
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")                         '01 SUELDO
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          '04 COMISIONES POR VENTAS
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                        '05 CUARTOS EXTRAS
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' From here on several steps add to PGR1 with +=, so their taxable parts accumulate in
            ' call order.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                       '07C HORAS EXTRAS
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                 '11 PRIMA DOMINICAL 
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      '12    VACACIONES 
            ' Proportional vacations run after regular vacations and before the vacation premium,
            ' so the premium step finds concept 21 seeded with the settlement vacation days.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                     '13 PRIMA VACACIONES
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)       '04 AGUINALDO    
            ' Indemnity concepts 32, 32A, 32B and 33 are all set before c_EXENTOS_INDEMNIZACION_
            ' runs.
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                       '05 INDEMNIZACION
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)         '21 LIQUIDACION 20 DIAS POR AÑO
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                   '06 PRIMA DE ANTIGÜEDAD
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     '49.1 EXENTOS INDEMNIZACION
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           '37A PREMIO PUNTUALIDAD
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            '38A PREMIO ASISTENCIA
            ' Contribution 42 is computed before the two fund payouts that add it, and 44 runs
            ' before 44A because 44 assigns EX44 and 44A adds to it.
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings are complete at this point; their totals, exemptions and taxable pay are
            ' taken before deductions and tax.
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          '56.9 PERCEPCIONES
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' ISPTProyectaPeriodo 1 and 3 use this class's monthly tax calculation and 2 uses
            ' d_51_ISPT_Proyecta; any other value computes no tax here.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                      '10 IMPUESTO SOBRE LA RENTA
                Case 2
                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                   '11 CUOTAS IMSS
            Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         '22.1 PENSION ALIMENTICIA  
            ' Housing credit and housing insurance run only when DVIG is positive, and the
            ' insurance step reads 56, so the credit step must come first.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  '49.5 PRESTAMO INFONAVIT
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                    '17 CUOTA SINDICAL
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'LIQUIDACION 
            If mCONCEPTOS.Item("DVIG").Total > 0 Then Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               '43 PROVISION IMSS
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '44 PROVISION INFONAVIT
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                           '45 PROVISION AGUINALDO
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   '46 PROVISION PRIMA VACACIONES
            ' Earnings are totalled again after the provisions, then deductions, before the
            ' net-pay steps read them.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  '55 PERCEPCIONES
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   '47.9 DEDUCCIONES
            Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '54.99 NOMINA A CHEQUE
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
