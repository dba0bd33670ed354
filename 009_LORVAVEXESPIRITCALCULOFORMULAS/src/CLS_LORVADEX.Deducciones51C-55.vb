' Computes the deduction concepts 51C through 55 for one worker in one payroll period. Each method
' writes Total, and sometimes Saldo, into the shared concept collection keyed by concept code.
' Most follow one pattern: a manually captured concept takes its Cap value, otherwise its Total is
' derived from other concepts' totals, carried balances or the IMSS rate table. Several methods
' read totals set elsewhere (42, 45, DVIG, DVAC, PERC, NOGR), and d_55 reads 52's Total, so d_52
' has to run before it. Each method catches its own errors and shows them in a message box,
' keeping whatever it had already assigned.
Imports LORVAVEX.ESPIRIT.MOD_SRV
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Credit adjustment 51C. A captured concept takes Cap1; the zero check gives the same result
    ''' as assigning Cap1 directly. Otherwise the total comes from the worker's balance rows keyed
    ''' "51C".
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim mSaldo As CLS_SALDOS, xsaldo As Double

            ' Captured values win over any balance; the balances are not read or changed on this
            ' path.
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' A Nothing balance collection leaves Total and Saldo as they were.
                If Not mSALDOS Is Nothing Then
                    ' Every matching row adds to Total with +=, so several 51C rows are summed on
                    ' top of Total's starting value. Saldo keeps only the last matching row's
                    ' remainder.
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' xsaldo is what would remain after taking the full discount from this
                            ' balance.
                            xsaldo = mSaldo.Saldo - mSaldo.Descuento
                            ' Adds the smaller of discount and balance, so the deduction never
                            ' exceeds what is owed. Example: Saldo 500, Descuento 200 gives xsaldo
                            ' 300, adds 200 and leaves 300. Saldo 150, Descuento 200 gives xsaldo
                            ' -50, adds 150 and leaves 0.
                            mCONCEPTOS("51C").Total += IIf(xsaldo > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(xsaldo > 0, xsaldo, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' Shows the method name and the exception text. Assignments made before the failure
            ' stay in the collection.
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 51D is only ever set from a capture. When it is not captured, its Total is left as it was.
    ''' </summary>
    Public Function d_51D_Dev_Subs_Para_el_EMpleo_Mes_Anterior_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            If mCONCEPTOS("51D").Capturado = True Then
                If mCONCEPTOS("51D").Cap1 <> 0 Then
                    mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                Else
                    mCONCEPTOS("51D").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' IMSS employee fee 52. A captured Cap1 is used as is. Otherwise the fee is built from the
    ''' newest rate row and the integrated daily salary. When the worker had a movement in the
    ''' period, the days are split into two segments, one at the previous salary and one at the
    ''' current salary.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Both values pick the daily UMA when the concept's AplicaUma is "SI",
                        ' otherwise the minimum wage. mSalarioMin is the base for the three-times
                        ' excess threshold and for the contribution caps.
                        Dim mUMA As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mSalarioMin As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mDiasBaseCot As Double
                        Dim xCuotaAnterior As Double = 0
                        Dim xCuotaActual As Double = 0

                        ' With concept 50 captured, the base days are days worked minus vacation
                        ' (DVAC) and DPXP days. Otherwise they are the DVIG total.
                        If mCONCEPTOS("50").Capturado = True Then
                            mDiasBaseCot = .DiasTrabajados - (mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                        Else
                            mDiasBaseCot = mCONCEPTOS("DVIG").Total
                        End If

                        If mCONCEPTOS("52").Capturado = True Then

                            mCONCEPTOS("52").Total = mCONCEPTOS("52").Cap1

                        Else

                            ' The period's first and last dates are passed, and a True result
                            ' selects the two-segment calculation.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then

                                Dim xDiasDescontar As Double, xDiasMovimiento As Double

                                ' Splits the base days around the movement. Example: 15 base days
                                ' with DiasMovimiento 6 gives 9 days at the previous salary and 6
                                ' days at the current one.
                                xDiasDescontar = mDiasBaseCot - .DiasMovimiento
                                xDiasMovimiento = .DiasMovimiento

                                Dim xAguinaldo As Double, xEstimuloPuntualidad As Double, xAguinaldoDif As Double, xAguinaldoDifAnterior As Double

                                xAguinaldo = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365

                                xEstimuloPuntualidad = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / .DiasTrabajados

                                ' The first segment is priced at the salary that applied before
                                ' the movement.
                                Dim xSueldoIntegrado As Double = .SalarioIntegradoAnterior

                                Dim cpt As Double, pdt As Double, crpt As Double, ivt As Double, cvt As Double, cvst As Integer, ivst As Integer

                                Dim drArray1() As DataRow
                                ' The rate row is the newest one dated on or before the period's
                                ' end. With no such row, every rate stays
                                ' 0 and the fee comes out 0.
                                drArray1 = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                If drArray1.Length > 0 Then

                                    Dim drPORCIMSS As DataRow

                                    drPORCIMSS = drArray1(0)

                                    cpt = IIf(Not IsDBNull(drPORCIMSS("cpt")), drPORCIMSS("cpt"), 0)
                                    pdt = IIf(Not IsDBNull(drPORCIMSS("pdt")), drPORCIMSS("pdt"), 0)
                                    crpt = IIf(Not IsDBNull(drPORCIMSS("crpt")), drPORCIMSS("crpt"), 0)
                                    ivt = IIf(Not IsDBNull(drPORCIMSS("ivt")), drPORCIMSS("ivt"), 0)
                                    cvt = IIf(Not IsDBNull(drPORCIMSS("cvt")), drPORCIMSS("cvt"), 0)
                                    cvst = IIf(Not IsDBNull(drPORCIMSS("cvst")), drPORCIMSS("cvst"), 0)
                                    ivst = IIf(Not IsDBNull(drPORCIMSS("ivst")), drPORCIMSS("ivst"), 0)

                                Else

                                End If

                                ' Assigning the Double day count to an Integer rounds it to a
                                ' whole number using banker's rounding.
                                Dim xDias As Integer = xDiasDescontar
                                Dim xDiasAus As Integer = mCONCEPTOS("DAUS").Total
                                Dim xDiasIncapa As Integer = mCONCEPTOS("DINCAP").Total

                                Dim xAccionIMSS As Double
                                Dim xAccionRT As Double
                                Dim xAccionGV As Double
                                Dim xExcedente As Double
                                Dim xPrestacionesSim As Double
                                Dim xPrestacionesPag As Double

                                ' The excess applies only to the integrated salary above three
                                ' times the base, over worked plus absent days, and is floored at
                                ' 0. Example: base 100, salary 400, cpt 0.4 and 15 days give (400
                                ' - 300) * 0.004 * 15 = 6.
                                xExcedente = (xSueldoIntegrado - (mSalarioMin * 3)) * (cpt / 100) * (xDias + xDiasAus)
                                If xExcedente < 0 Then xExcedente = 0

                                ' The RT and GV parts apply their rates to the full integrated
                                ' salary over worked plus absent days.
                                xAccionRT = xSueldoIntegrado * (pdt / 100) * (xDias + xDiasAus)

                                xAccionGV = xSueldoIntegrado * (crpt / 100) * (xDias + xDiasAus)

                                ' Caps the salary at ivst times the base and multiplies by worked
                                ' days only, without absences. Example: ivst 25 and base 100 cap
                                ' at 2500, so a salary of 3000 is charged as 2500 * ivt% * days.
                                If .SalarioIntegradoAnterior >= ivst * mSalarioMin Then
                                    xPrestacionesSim = mSalarioMin * ivst * (ivt / 100) * xDias
                                Else
                                    xPrestacionesSim = .SalarioIntegradoAnterior * (ivt / 100) * xDias
                                End If

                                ' The same cap rule applies with cvst and cvt.
                                If .SalarioIntegradoAnterior >= cvst * mSalarioMin Then
                                    xPrestacionesPag = mSalarioMin * cvst * (cvt / 100) * xDias
                                Else
                                    xPrestacionesPag = .SalarioIntegradoAnterior * (cvt / 100) * xDias
                                End If

                                If xExcedente < 0 Then xExcedente = 0

                                ' Keeps the previous-salary segment so it can be added to the
                                ' current-salary segment below.
                                xCuotaAnterior = xExcedente + xAccionRT + xAccionGV + xPrestacionesSim + xPrestacionesPag

                                xAguinaldo = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365

                                xEstimuloPuntualidad = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / .DiasTrabajados

                                ' Switches to the current integrated salary for the days from the
                                ' movement on.
                                xSueldoIntegrado = .SueldoIntegrado

                                ' This runs the same filter and sort again, so both segments use
                                ' the same rate row.
                                drArray1 = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                If drArray1.Length > 0 Then

                                    Dim drPORCIMSS As DataRow

                                    drPORCIMSS = drArray1(0)

                                    cpt = IIf(Not IsDBNull(drPORCIMSS("cpt")), drPORCIMSS("cpt"), 0)
                                    pdt = IIf(Not IsDBNull(drPORCIMSS("pdt")), drPORCIMSS("pdt"), 0)
                                    crpt = IIf(Not IsDBNull(drPORCIMSS("crpt")), drPORCIMSS("crpt"), 0)
                                    ivt = IIf(Not IsDBNull(drPORCIMSS("ivt")), drPORCIMSS("ivt"), 0)
                                    cvt = IIf(Not IsDBNull(drPORCIMSS("cvt")), drPORCIMSS("cvt"), 0)
                                    cvst = IIf(Not IsDBNull(drPORCIMSS("cvst")), drPORCIMSS("cvst"), 0)
                                    ivst = IIf(Not IsDBNull(drPORCIMSS("ivst")), drPORCIMSS("ivst"), 0)

                                Else

                                End If

                                ' The second segment covers only the movement days. Absences and
                                ' incapacity are read again from the same concepts, so both
                                ' segments add the same absent days.
                                xDias = xDiasMovimiento
                                xDiasAus = mCONCEPTOS("DAUS").Total
                                xDiasIncapa = mCONCEPTOS("DINCAP").Total

                                xExcedente = (xSueldoIntegrado - (mSalarioMin * 3)) * (cpt / 100) * (xDias + xDiasAus)
                                If xExcedente < 0 Then xExcedente = 0

                                xAccionRT = xSueldoIntegrado * (pdt / 100) * (xDias + xDiasAus)

                                xAccionGV = xSueldoIntegrado * (crpt / 100) * (xDias + xDiasAus)

                                ' Caps compare against the current SueldoIntegrado here, while the
                                ' first segment compared the previous salary.
                                If .SueldoIntegrado >= ivst * mSalarioMin Then
                                    xPrestacionesSim = mSalarioMin * ivst * (ivt / 100) * xDias
                                Else
                                    xPrestacionesSim = .SueldoIntegrado * (ivt / 100) * xDias
                                End If

                                If .SueldoIntegrado >= cvst * mSalarioMin Then
                                    xPrestacionesPag = mSalarioMin * cvst * (cvt / 100) * xDias
                                Else
                                    xPrestacionesPag = .SueldoIntegrado * (cvt / 100) * xDias
                                End If

                                If xExcedente < 0 Then xExcedente = 0

                                ' The comparison is always against the minimum wage, even when the
                                ' fee base is the UMA. Workers at or below it pay no 52, and both
                                ' segments go to PCOSM instead.
                                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                    mCONCEPTOS("52").Total = 0
                                    mCONCEPTOS("52A").Total = 0

                                    mCONCEPTOS("PCOSM").Total = xCuotaAnterior + xExcedente + xAccionRT + xAccionGV + xPrestacionesSim + xPrestacionesPag
                                Else
                                    ' Above the minimum wage, 52 is the sum of both segments, and
                                    ' 52A and PCOSM are cleared.
                                    xCuotaActual = xExcedente + xAccionRT + xAccionGV + xPrestacionesSim + xPrestacionesPag

                                    mCONCEPTOS("52").Total = xCuotaAnterior + xCuotaActual
                                    mCONCEPTOS("52A").Total = 0
                                    mCONCEPTOS("PCOSM").Total = 0

                                End If

                            Else
                                ' With no movement in the period, one segment at the current
                                ' integrated salary covers all the days.
                                Dim xAguinaldo As Double, xEstimuloPuntualidad As Double, xAguinaldoDif As Double, xAguinaldoDifAnterior As Double

                                xAguinaldo = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365

                                xEstimuloPuntualidad = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / .DiasTrabajados

                                Dim xSueldoIntegrado As Double = .SueldoIntegrado

                                Dim cpt As Double, pdt As Double, crpt As Double, ivt As Double, cvt As Double, cvst As Integer, ivst As Integer

                                Dim drArray1() As DataRow
                                drArray1 = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                If drArray1.Length > 0 Then

                                    Dim drPORCIMSS As DataRow

                                    drPORCIMSS = drArray1(0)

                                    cpt = IIf(Not IsDBNull(drPORCIMSS("cpt")), drPORCIMSS("cpt"), 0)
                                    pdt = IIf(Not IsDBNull(drPORCIMSS("pdt")), drPORCIMSS("pdt"), 0)
                                    crpt = IIf(Not IsDBNull(drPORCIMSS("crpt")), drPORCIMSS("crpt"), 0)
                                    ivt = IIf(Not IsDBNull(drPORCIMSS("ivt")), drPORCIMSS("ivt"), 0)
                                    cvt = IIf(Not IsDBNull(drPORCIMSS("cvt")), drPORCIMSS("cvt"), 0)
                                    cvst = IIf(Not IsDBNull(drPORCIMSS("cvst")), drPORCIMSS("cvst"), 0)
                                    ivst = IIf(Not IsDBNull(drPORCIMSS("ivst")), drPORCIMSS("ivst"), 0)

                                Else

                                End If

                                ' The days are the base days plus DPEND and DVAC. Example: DVIG 15
                                ' with no pending or vacation days gives 15.
                                Dim xDias As Integer = mDiasBaseCot + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total
                                Dim xDiasAus As Integer = mCONCEPTOS("DAUS").Total
                                Dim xDiasIncapa As Integer = mCONCEPTOS("DINCAP").Total

                                Dim xAccionIMSS As Double
                                Dim xAccionRT As Double
                                Dim xAccionGV As Double
                                Dim xExcedente As Double
                                Dim xPrestacionesSim As Double
                                Dim xPrestacionesPag As Double

                                ' These are the same excess, RT, GV and capped contribution
                                ' formulas as in the movement case, applied once.
                                xExcedente = (xSueldoIntegrado - (mSalarioMin * 3)) * (cpt / 100) * (xDias + xDiasAus)
                                If xExcedente < 0 Then xExcedente = 0

                                xAccionRT = xSueldoIntegrado * (pdt / 100) * (xDias + xDiasAus)

                                xAccionGV = xSueldoIntegrado * (crpt / 100) * (xDias + xDiasAus)

                                If .SueldoIntegrado >= ivst * mSalarioMin Then
                                    xPrestacionesSim = mSalarioMin * ivst * (ivt / 100) * xDias
                                Else
                                    xPrestacionesSim = .SueldoIntegrado * (ivt / 100) * xDias
                                End If

                                If .SueldoIntegrado >= cvst * mSalarioMin Then
                                    xPrestacionesPag = mSalarioMin * cvst * (cvt / 100) * xDias
                                Else
                                    xPrestacionesPag = .SueldoIntegrado * (cvt / 100) * xDias
                                End If

                                If xExcedente < 0 Then xExcedente = 0


                                ' Uses the same minimum-wage split as the movement case, with only
                                ' this single segment's fee.
                                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                    mCONCEPTOS("52").Total = 0
                                    mCONCEPTOS("52A").Total = 0

                                    mCONCEPTOS("PCOSM").Total = xExcedente + xAccionRT + xAccionGV + xPrestacionesSim + xPrestacionesPag
                                Else
                                    xCuotaActual = xExcedente + xAccionRT + xAccionGV + xPrestacionesSim + xPrestacionesPag

                                    ' xCuotaAnterior is still 0 on this path, so 52 equals the
                                    ' single segment's fee.
                                    mCONCEPTOS("52").Total = xCuotaAnterior + xCuotaActual
                                    mCONCEPTOS("52A").Total = 0
                                    mCONCEPTOS("PCOSM").Total = 0

                                End If


                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers 53 are kept in step with concept 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A nonzero capture overwrites 45 as well. 45 is one of the totals summed in
                ' d_52's per-day estimate, so the order of calls decides which value that sum
                ' sees.
                If .Item("53").Capturado = True Then

                    ' A capture of 0 leaves both 53 and 45 unchanged.
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If

                Else

                    ' When not captured, 53 mirrors 45's total as it stands at call time.
                    .Item("53").Total = .Item("45").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund 54. A capture takes the first nonzero of Cap1, Cap2 and Cap3, and 0 when all
    ''' are zero. Otherwise it mirrors concept 42 and carries the accumulated balance forward.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("54").Capturado = True Then

                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                    ' Precedence is Cap1 first, then Cap2, then Cap3.
                    ElseIf .Item("54").Cap2 <> 0 Then
                        .Item("54").Total = .Item("54").Cap2
                    ElseIf .Item("54").Cap3 <> 0 Then
                        .Item("54").Total = .Item("54").Cap3
                    Else
                        .Item("54").Total = 0
                    End If
                Else
                    ' The running balance adds this period's amount to any stored balance.
                    ' Example: a stored 1000 plus 150 from 42 gives 1150. With no stored balance,
                    ' the balance equals this period's amount. The captured branch does not touch
                    ' Saldo.
                    .Item("54").Total = .Item("42").Total
                    If mSALDOS("54") IsNot Nothing Then
                        .Item("54").Saldo = mSALDOS("54").Saldo + .Item("54").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54A works like 54 under its own key and balance, and is also fed from concept 42's total.
    ''' </summary>
    Public Function d_54A_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("54A").Capturado = True Then

                    If .Item("54A").Cap1 <> 0 Then
                        .Item("54A").Total = .Item("54A").Cap1
                    ElseIf .Item("54A").Cap2 <> 0 Then
                        .Item("54A").Total = .Item("54A").Cap2
                    ElseIf .Item("54A").Cap3 <> 0 Then
                        .Item("54A").Total = .Item("54A").Cap3
                    Else
                        .Item("54A").Total = 0
                    End If
                Else
                    ' 54 and 54A both take the same 42 total when neither is captured.
                    .Item("54A").Total = .Item("42").Total

                    ' Looks up the stored 54A balance, separate from 54's.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Item("54A").Saldo = mSALDOS("54A").Saldo + .Item("54A").Total
                    Else
                        .Item("54A").Saldo = .Item("54A").Total
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54A_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

	''' <summary>
	''' Savings-fund refund 54B is set only from a capture. Being Overridable, it can be replaced in
	''' a derived class.
	''' </summary>
	Public Overridable Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			If mCONCEPTOS("54B").Capturado = True Then
				If mCONCEPTOS("54B").Cap1 <> 0 Then
					mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
				Else
					mCONCEPTOS("54B").Total = 0
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' December savings fund 54C follows the same capture-only rule as 54B. Without a capture its
	''' Total is not touched.
	''' </summary>
	Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("54C").Capturado = True Then
                If mCONCEPTOS("54C").Cap1 <> 0 Then
                    mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1
                Else
                    mCONCEPTOS("54C").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Alimony 55. A capture takes Cap1 as is, including 0. Otherwise it is computed from the
    ''' worker's identity and already-computed totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS("55").Capturado = True Then
                            mCONCEPTOS("55").Total = mCONCEPTOS("55").Cap1
                        Else
                            ' Loads the worker's basic kardex before the calculation.
                            mTRABAJADOR.LoadKardexBasico()
                            ' .TipoNomina binds to the innermost With, which is mPERIODO. The call
                            ' receives the PERC, 51, 51A, 52 and NOGR totals with six zero
                            ' arguments between them, so those concepts must already be computed,
                            ' 52 by d_52.
                            mCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia _
                            (mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, mPERIODO.Clave, mCONCEPTOS("PERC").Total, _
                            mCONCEPTOS("51").Total, mCONCEPTOS("51A").Total,
                            mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' A failure here leaves 55's previous Total in place and reports the method name.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try


    End Function

End Class
