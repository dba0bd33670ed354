' Computes the line items of an employee's final settlement and stores them in a concept
' collection whose entries are looked up by code, such as "10", "30", "PGR1" or "DVIG". Each
' entry's Total is filled in, and on most items its Exento and Gravado are filled in too. The
' inputs are the worker's daily wage (SueldoDiario), the period dates, the CLS_FINIQUITO dates and
' amounts, prior accumulations (mANUALES), balances (mSALDOS) and the global gPARAMS02 limits.
' ProcesarCalculoFiniquito fixes the order of the calls: first the day counters, then the
' perceptions, then the totals, tax, deductions and provisions, and last the totals again. The
' collections are shared state that each method changes in place, and PGR1, EXEN, EX44 and the
' EX-prefixed items are added to by several methods, so calling the methods in another order
' changes the results. Each method catches its own errors and shows them in a message box, then
' lets the run go on, and only ProcesarCalculoFiniquito rethrows.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Extends CLS_PM_NF with the settlement variants. The Overridable members,
''' d_51_ISPT_ProyectaSUBSMen_FIN, c_DINCAP_DiasIncapacidadEGFIN and
''' c_DIASF_DiasFaltaInjustificada_FIN, can be replaced by a further subclass.
''' </summary>
Public Class CLS_PM_NF_fin
    Inherits CLS_PM_NF

    Dim OPERACION As String
    ''' <summary>
    ''' Prices items 10, 11, 17 and 18 and splits each into exempt and taxable parts. Items 10, 17
    ''' and 18 share one exempt cap and use it in that order, each taking only what the earlier ones
    ''' left. Their exempt shares are stored in EX10, EX17 and EX18, and each taxable remainder is
    ''' added to PGR1. Because of that, this must run before anything reads PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mTRABAJADORc = mTRABAJADOR
                ' Only 10, 11 and EX10 are reset here. Items 17, 18, EX17 and EX18 keep any Total
                ' they arrived with unless they are captured and recomputed below.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim IMPTOTALEX1 As Double
                Dim mNumDias As Integer
                ' Item 10's Cap1 sets the multiplier of the cap for all three items. Cap1 below 9
                ' gives 1, and 9 or more gives 2. Example: Cap1 6 gives a cap of base × 5 × 1,
                ' while Cap1 12 gives base × 5 × 2.
                mNumDias = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 is a count and Cap2 a fixed amount, and exactly one of them must be
                    ' non-zero. If both or neither are set, Total stays at the 0 set above.
                    ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 = 300.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADORc.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The base of the cap is chosen by this item's Exento_UMA flag, either the UMA
                    ' daily value or SalarioMinimoDf.
                    IMPTOTALEX1 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mNumDias
                    ' A worker earning SalarioMinimoDf or less gets the whole amount exempt, with
                    ' no cap applied and nothing added to PGR1.
                    If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half of Total is exempt, up to the cap. Example: Total 300 and
                        ' cap 500 give 150 ≤ 500, so Exento 150, Gravado 150 and PGR1 grows by
                        ' 150. Total 1200 with the same cap gives 600 > 500, so Exento 500 and
                        ' PGR1 grows by 700.
                        If (.Item("10").Total / 2) <= IMPTOTALEX1 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = IMPTOTALEX1
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - IMPTOTALEX1)
                            .Item("10").Exento = IMPTOTALEX1
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Rate of three times the hourly wage, fully taxable, and added whole to PGR1.
                ' Cap2 is not read for this item. Example: 400 / 8 × 3 × 2 = 300.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADORc.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike item 10, Cap1 here multiplies the full daily wage rather than an
                        ' hourly rate. Example: 400 × 2 × 1 = 800.
                        .Item("17").Total = mTRABAJADORc.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The cap is rebuilt from this item's own Exento_UMA flag but still uses
                    ' mNumDias from item 10.
                    IMPTOTALEX1 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mNumDias
                    If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The half of 17 is weighed against what EX10 has not used. Example: cap
                        ' 1000, EX10 300 and Total 800 give 400 + 300 ≤ 1000, so 400 is exempt.
                        ' With Total 1600, 800 + 300 > 1000, so the exempt part is 1000 − 300 =
                        ' 700 and PGR1 grows by 900.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= IMPTOTALEX1 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Exento and EX17 take whatever is left of the shared cap after item
                            ' 10, and the rest of the Total becomes taxable.
                            .Item("EX17").Total = IMPTOTALEX1 - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = IMPTOTALEX1 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADORc.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    IMPTOTALEX1 = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mNumDias
                    If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Item 18 is last in the chain, so it sees what remains after both EX10
                        ' and EX17.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= IMPTOTALEX1 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = IMPTOTALEX1 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = IMPTOTALEX1 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Clamps EX18.Total at zero when items 10 and 17 already used up the cap.
                        ' Item 18's Exento, set just above, is not changed here.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so the caller goes on with whatever totals were
            ' written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (item 19). Cap2 days are paid without the eligibility checks, and Cap1 days
    ''' are paid only to workers who pass them. In both cases Total is days × SueldoDiario ×
    ''' gPARAMS02.PrimaDominical, and the exempt part is limited to one base per day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The inner With shadows this outer one, so every leading-dot access in the block
            ' refers to mCONCEPTOS.
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Entered when any of Cap1, Cap2 or Capturado is set. A captured item with
                    ' both Cap1 and Cap2 at zero passes this test but writes nothing.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' Cap2 takes precedence over Cap1 and skips the exclusion lists and
                        ' rest-day check below.
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give Total
                            ' 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mTope = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt cap is the base times the day count. With a base of 200
                            ' and Cap2 2 the cap is 400, so a Total of 200 is all exempt. A Total
                            ' of 500 gives Exento 400 and adds 100 to PGR1.
                            If .Item("19").Total > (mTope * .Item("19").Cap2) Then
                                .Item("EX19").Total = mTope * .Item("19").Cap2
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTope * .Item("19").Cap2)
                                .Item("19").Exento = mTope * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' As in the payroll, a code matches only as a whole comma-wrapped
                                ' entry of the configured list. On a match the concept is unmarked
                                ' and the method leaves with no Total computed.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                ' A worker with either of the two rest-day fields set to DOMINGO
                                ' is excluded in the same way as a listed type, department or
                                ' position.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                ' Same pricing and cap as the Cap2 branch, with Cap1 as the day
                                ' count.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim mTope = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (mTope * .Item("19").Cap1) Then
                                    .Item("EX19").Total = mTope * .Item("19").Cap1
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTope * .Item("19").Cap1)
                                    .Item("19").Exento = mTope * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation (item 20A). A captured Cap1 is days priced at SueldoDiario, and
    ''' otherwise Cap2 is a fixed amount. If the item is not captured, the days are worked out from
    ''' the settlement: for settlements other than F09 they are accrued since the last anniversary,
    ''' and for F09 they come from a lookup. Exento is always 0. The resulting days also feed DVAC
    ''' and, when item 21 was left empty, item 21's Cap1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABAJADORC = mTRABAJADOR
        Dim mCONCEPTOSc = mCONCEPTOS
        Try
            If mCONCEPTOSc.Item("20A").Capturado Then
                If mCONCEPTOSc.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("20A").Total = mCONCEPTOSc.Item("20A").Cap1 * mTRABAJADORC.SueldoDiario
                Else
                    mCONCEPTOSc.Item("20A").Total = mCONCEPTOSc.Item("20A").Cap2
                End If
                mCONCEPTOSc.Item("20A").Exento = 0
                mCONCEPTOSc.Item("20A").Gravado = mCONCEPTOSc.Item("20A").Total - mCONCEPTOSc.Item("20A").Exento
            Else
                ' Accrual path: the count starts from the most recent anniversary of the hire date
                ' that falls on or before the leave date.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim mDiasTrab = 0.0
                    Dim mAntig = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If the anniversary returned falls after the leave date, one year is taken
                    ' off so the count starts at the anniversary before leaving.
                    If mFINIQUITO.FechaBaja < mAntig Then
                        mAntig = DateAdd(DateInterval.Year, -1, mAntig)
                    End If
                    ' Inclusive day count. Example: anniversary 1 March and leave date 30 March
                    ' give 29 + 1 = 30 days.
                    Dim mAntiguedadDias = DateDiff(DateInterval.Day, mAntig, mFINIQUITO.FechaBaja) + 1
                    ' Daily accrual of the yearly entitlement. Example: PrestacionVacaciones 12
                    ' over 30 days gives 12 / 365 × 30 ≈ 0.986 days, and at 400 a day IMPORTE ≈
                    ' 394.52.
                    Dim mDiaXano = mTRABAJADORC.PrestacionVacaciones / 365
                    Dim mDiasAcum As Integer = mAntiguedadDias
                    Dim mDiasVacaciones = mDiaXano * mDiasAcum
                    mDiasTrab = mDiasTrab + mDiasVacaciones
                    Dim IMPORTE = mDiasTrab * mTRABAJADORC.SueldoDiario
                    Dim MONTO_P_VAC = mCONCEPTOSc.Item("20A").Total * (mTRABAJADORC.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional day count, because DVAC and item 21 below copy it
                    ' from here.
                    mCONCEPTOSc.Item("20A").Cap1 = mDiasTrab
                    mCONCEPTOSc.Item("20A").Total = IMPORTE
                    mCONCEPTOSc.Item("20A").Exento = 0
                    mCONCEPTOSc.Item("20A").Gravado = mCONCEPTOSc.Item("20A").Total - mCONCEPTOSc.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The F09 path measures from the hire date itself, not from the last
                    ' anniversary.
                    Dim mAntiguedadDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Integer division truncates: 547 days gives 1 and 548 days gives 1.
                    Dim mAntiguedadAnos As Integer = mAntiguedadDias \ 365

                    mAntiguedadAnos = Int(mAntiguedadAnos)
                    ' Service of less than one full year still looks up the row for one year.
                    mAntiguedadAnos = IIf(mAntiguedadAnos <= 0, 1, mAntiguedadAnos)
                    Dim mDiasTrab As Double = 0
                    Dim mDiasVacaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAntiguedadAnos)
                    ' Only the first row of the returned table is read, and a DBNull
                    ' VACACIONES_DIF gives 0 days. A table with no rows raises an error at
                    ' Rows(0), which the Catch reports, leaving 20A's Cap1 and Total unchanged.
                    If mDiasVacaciones IsNot Nothing Then
                        Dim mRowItem = mDiasVacaciones.Rows(0)
                        mDiasTrab = IIf(Not IsDBNull(mRowItem.Item("VACACIONES_DIF")), mRowItem.Item("VACACIONES_DIF"), 0)
                    End If
                    mCONCEPTOSc.Item("20A").Cap1 = mDiasTrab
                    mCONCEPTOSc.Item("20A").Total = mDiasTrab * mTRABAJADORC.SueldoDiario
                    mCONCEPTOSc.Item("20A").Exento = 0
                    mCONCEPTOSc.Item("20A").Gravado = mCONCEPTOSc.Item("20A").Total - mCONCEPTOSc.Item("20A").Exento
                End If
            End If

            ' DVAC copies 20A's Cap1 on every path. When 20A was captured with only Cap2, this
            ' makes DVAC 0.
            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOSc.Item("20A").Cap1
            ' Item 21 receives the vacation days only when it was neither captured nor given Cap1
            ' or Cap3. Marking it captured then sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
            ' branch.
            If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado _
                AndAlso (mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado) Then
                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOSc.Item("20A").Cap1
                mCONCEPTOS.Item("21").Capturado = True
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation balance (item 20B), paid in days at SueldoDiario and fully taxable. A captured Cap1
    ''' is the day count. Otherwise, when PagaVac is "SI", the balance row for the worker comes from
    ''' gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                ' The locals are Integer, so a fractional Cap1 or SALDO is rounded to a whole day
                ' on assignment, with halves going to the even number: 2.5 becomes 2 and 3.5
                ' becomes 4.
                Dim mSaldo As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    mSaldo = .Item("20B").Cap1
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    ' Only the first matching row is used. A worker with no row keeps a balance of
                    ' 0 and so is paid 0.
                    Dim rows() = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                    If rows.Length > 0 Then
                        mSaldo = rows(0).Item("SALDO")
                        mPrestacion = rows(0).Item("PRESTACION")
                        mDuracion = rows(0).Item("DURACION")
                        .Item("20B").Cap1 = mSaldo
                        .Item("20B").Cap2 = mPrestacion
                        .Item("20B").Cap3 = mDuracion
                    End If
                End If
                ' These assignments run on every path. A captured 20B therefore leaves with Cap2
                ' and Cap3 at 0, and a worker whose PagaVac is not "SI" ends with all three Caps
                ' and Total at 0.
                .Item("20B").Cap1 = mSaldo
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion
                ' Example: a balance of 5 days at 400 gives Total 2000 and Gravado 2000.
                .Item("20B").Total = mSaldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how prima vacacional is priced for item 21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Captured, or given Cap3: Cap2 takes the worker's f_pvaca and the captured
                ' routine prices it. Otherwise the proportional routine prices it.
                ' p_20A_VacacionesProporcion may already have switched this item to captured.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional year-end bonus (30). A captured Cap1, else Cap2, is an amount. Otherwise the
    ''' days run from January 1 of the leave year, or from the hire date if later, up to the leave
    ''' date, minus absence and incapacity days.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        ' Cap1 and Cap2 are amounts here, while items 32 and 32A treat a captured
                        ' Cap1 as days.
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Building the date as "01/01/yyyy" gives 1 January in either day/month order,
                    ' so the result does not depend on the culture.
                    Dim mAntig = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= mAntig Then
                        mAntig = mFINIQUITO.FechaIngreso
                    End If
                    Dim mDiasFaltasI As Integer = 0
                    Dim mDiasIncapacidades As Integer = 0
                    Dim mFiltro As String
                    Dim mDt = mTRABAJADOR.GetAusentismos
                    If mDt IsNot Nothing Then
                        ' Absences of type F, P, X and S inside the window count one day per row.
                        ' The # date literals are written MM/dd/yyyy, which DataTable.Select reads
                        ' the same in every culture.
                        mFiltro = "(fecha_ausentismo>=#" & Format(mAntig, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mDiasFaltasI = mDt.Select(mFiltro).Length
                    End If
                    If gdtINCAPACIDADES IsNot Nothing Then
                        ' Incapacity rows for this worker in gdtINCAPACIDADES with dates inside
                        ' the window also count one day each.
                        mFiltro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mAntig, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        mDiasIncapacidades = gdtINCAPACIDADES.Select(mFiltro).Length
                    End If
                    ' Inclusive days minus those absences. Example: 1 January to 31 March in a
                    ' non-leap year is 89 + 1 = 90 days, and with 2 absences and 1 incapacity the
                    ' result is 87.
                    Dim mAntiguedadDias = DateDiff(DateInterval.Day, mAntig, mFINIQUITO.FechaBaja) + 1 - (mDiasFaltasI + mDiasIncapacidades)
                    ' Example: PrestacionAguinaldo 15 and 87 days give 15 / 365 × 87 ≈ 3.575 days,
                    ' and at 400 a day IMPORTE ≈ 1430.14.
                    Dim mDiaXano = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dim mDiasAcum As Integer = mAntiguedadDias
                    Dim mDiasAguinaldo = mDiaXano * mDiasAcum
                    Dim IMPORTE As Double = mDiasAguinaldo * mTRABAJADOR.SueldoDiario
                    .Item("30").Cap1 = mDiaXano * mDiasAcum
                    .Item("30").Total = IMPORTE
                End If
            End With
            ' The exempt cap is 30 daily bases minus what EX30 has already accumulated this year,
            ' floored at 0. Example: base 100 with 1000 accumulated gives 3000 − 1000 = 2000.
            Dim mIExtra = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mIExtra = mIExtra - mANUALES.Item("EX30").AcumuladoAnual
            mIExtra = IIf(mIExtra < 0, 0, mIExtra)
            With mCONCEPTOS
                ' Above the remaining cap, the cap is exempt. At or below it, everything is
                ' exempt. With no cap left, everything is taxable. Example with cap 2000: Total
                ' 1430.14 is all exempt, while Total 2500 gives Exento 2000 and Gravado 500. This
                ' method does not add to PGR1.
                If .Item("30").Total > mIExtra And mIExtra > 0 Then
                    .Item("EX30").Total = mIExtra
                    .Item("30").Exento = mIExtra
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    If .Item("30").Total <= mIExtra And mIExtra > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        If mIExtra = 0 Then
                            .Item("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnification (item 32). A captured Cap1 is days at SueldoDiario and a captured Cap2 is an
    ''' amount. Otherwise the settlement's amount, months or days are used, tried in that order.
    ''' Exento and Gravado are not set here, and c_EXENTOS_INDEMNIZACION_ runs later in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32").Capturado Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Cap1 records the amount expressed as days. Example: 12000 / 400 = 30.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' A month counts as 30 days. Example: 3 months give Cap1 90 and Total
                            ' 90 × 400 = 36000.
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        Else
                            ' If the amount, months and days are all zero, item 32 keeps whatever
                            ' it already held.
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                                .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 32A, fully taxable on every path. When it is not captured, it is computed only for
    ''' settlement F03 or for a worker whose Antiguedad is 15 or more. Otherwise its Total is left
    ''' as it was.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mTope = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mFINIQUITO
                With mCONCEPTOS
                    If .Item("32A").Capturado Then
                        If .Item("32A").Cap1 <> 0 Then
                            .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                        ElseIf .Item("32A").Cap2 <> 0 Then
                            .Item("32A").Total = .Item("32A").Cap2
                        Else
                            .Item("32A").Total = 0
                        End If
                    Else
                        ' When F03 and Antiguedad ≥ 15 both hold, the second block runs as well
                        ' and writes the same values again.
                        If mFINIQUITO.ClaveFiniquito = "F03" Then
                            Dim mTrabIndemn As Double = mFINIQUITO.AntiguedadDias
                            mTrabIndemn = mTrabIndemn / 365
                            ' Years of service are rounded up to the next whole year when the
                            ' fraction is 0.49 or more, and kept fractional otherwise. Example:
                            ' 2000 days gives 5.479, whose fraction 0.479 is kept, while 2010 days
                            ' gives 5.507, which becomes 6.
                            If mTrabIndemn - Int(mTrabIndemn) >= 0.49 Then
                                mTrabIndemn = Int(mTrabIndemn) + 1
                            Else
                                mTrabIndemn = mFINIQUITO.AntiguedadDias / 365
                            End If
                            ' Cap1 is those years times Antiguedad × 365, and Total prices Cap1 at
                            ' SueldoDiario.
                            .Item("32A").Cap1 = mTrabIndemn * (mTRABAJADOR.Antiguedad * 365)
                            .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                        End If

                        If mTRABAJADOR.Antiguedad >= 15 Then
                            Dim mTrabIndemn As Double = mFINIQUITO.AntiguedadDias
                            mTrabIndemn = mTrabIndemn / 365
                            If mTrabIndemn - Int(mTrabIndemn) >= 0.49 Then
                                mTrabIndemn = Int(mTrabIndemn) + 1
                            Else
                                mTrabIndemn = mFINIQUITO.AntiguedadDias / 365
                            End If
                            .Item("32A").Cap1 = mTrabIndemn * (mTRABAJADOR.Antiguedad * 365)
                            .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                        End If
                    End If
                    ' Exento is 0 for item 32A on every path, captured ones included, so all of
                    ' Total is Gravado.
                    .Item("32A").Exento = 0
                    .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Retirement bonus (item 32B). Only a captured Cap1 sets the Total, as an amount, and Exento
    ''' and Gravado are not touched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium (item 33). The daily rate used is SueldoDiario, but never more than twice
    ''' the base. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mTope = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' Example: base 200 and wage 500 exceed 400, so Cap1 12 gives 12 × 400 =
                        ' 4800. With a wage of 350, the result is 12 × 350 = 4200.
                        If mTRABAJADOR.SueldoDiario > (mTope * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (mTope * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    ' When the item is not captured, Cap1 records the settlement's
                    ' PrimaAntiguedad, and Total also multiplies by the worker's Antiguedad.
                    ' Example: 400 × 12 × 5 = 24000.
                    If mTRABAJADOR.SueldoDiario > (mTope * 2) Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = (mTope * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 40B, fully taxable. A captured Cap1 is the amount.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' PGR1 grows by 40B's Total whether or not it was captured. An item that was not
                ' captured still adds the Total it already had, including an amount
                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ may have copied into it.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 41A, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' Here Cap2 takes precedence over Cap1, which is the reverse of most items in
                    ' this class. The result is also copied to 53E.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 41C prices Cap1 days at SueldoDiario, adds them to PGR1 and marks them fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' Item 40B receives the same amount, with Exento 0. A later
                    ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ call that finds 40B not captured will then
                    ' add that amount to PGR1 as well.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker's savings fund payout (item 44), fully exempt. A captured amount comes from the first
    ''' non-zero of Cap1, Cap2 and Cap3. Otherwise the payout is the balance of "54" plus this
    ''' period's item 42 contribution. EX44 is set to the exempt part.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' When there is no "54" balance, Total and Exento keep their earlier values,
                    ' and item 42 is added on top. Example: a balance of 5000 and a contribution
                    ' of 250 give 5250.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    ' Plain assignment: EX44 starts over here, and
                    ' p_44A_LiquidacionFondoAhorroEmpresa then adds its own part to it.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company's savings fund payout (item 44A). It follows the same rules as item 44 but uses
    ''' balance "54A", and it adds to EX44 with += instead of assigning.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' Depends on p_44_LiquidacionFondoAhorroTrabajador having set EX44 first, as
                    ' ProcesarCalculoFiniquito does.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' Item 42's Total is also added here, so it is counted in both items 44 and
                    ' 44A.
                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food vouchers (item 45). A captured Cap1 is the amount. Otherwise the amount is a percentage
    ''' of SueldoDiario times the days paid. The exempt share is limited by a cap of one base per
    ''' day that counts this month's earlier vouchers. It is booked through EX49, EXEN, PGR1 and
    ''' item 49.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try
            mTRABAJADORc = mTRABAJADOR
            Dim mPeriodoc = mPERIODO
            Dim mConceptosC = mCONCEPTOS
            Dim mANUALESc = mANUALES

            Dim mSueldo = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORc.Clave.Trim, mPeriodoc.Ejercicio, mPeriodoc.MesAcumula)
            Dim mSueldoM = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORc.Clave.Trim, mPeriodoc.Ejercicio, mPeriodoc.MesAcumula)

            Dim mNumDias As Integer
            ' Days paid: DNOM when it is non-zero, otherwise DVIG. Example: DVIG 15 and DNOM 0
            ' give 15. DVIG 0 and DNOM 14 give 14. Both set gives DNOM. Both zero leaves 0.
            If mConceptosC.Item("DVIG").Total <> 0 And mConceptosC.Item("DNOM").Total = 0 Then
                mNumDias = mConceptosC.Item("DVIG").Total
            Else
                If mConceptosC.Item("DVIG").Total = 0 And mConceptosC.Item("DNOM").Total <> 0 Then
                    mNumDias = mConceptosC.Item("DNOM").Total
                End If
                If mConceptosC.Item("DVIG").Total <> 0 And mConceptosC.Item("DNOM").Total <> 0 Then
                    mNumDias = mConceptosC.Item("DNOM").Total
                End If
            End If

            ' Seventh-day and pending days are added. Example: 14 + 2 + 1 = 17.
            mNumDias = mNumDias + mConceptosC.Item("SEPD").Total + mConceptosC.Item("DPEND").Total
            Dim mTope = IIf(mConceptosC.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ' Multiplying by 30 and then dividing by 30 leaves base × days. Example: base 100 and
            ' 17 days give 1700.
            mTope = mTope / 30 * mNumDias
            Dim mImporte As Double = 0
            mConceptosC.Item("45").Total = mImporte
            If mConceptosC.Item("45").Capturado Then
                mImporte = mConceptosC.Item("45").Cap1
            Else
                Dim mPorc As Double
                ' Workers whose type starts with "S" use ValesDespensaSp, and all others use
                ' ValesDespensaCp.
                If Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mPorc = gPARAMS02.ValesDespensaSp
                Else
                    mPorc = gPARAMS02.ValesDespensaCp
                End If
                ' Example: 400 × 17 × 0.1 = 680.
                mImporte = mTRABAJADORc.SueldoDiario * mNumDias * mPorc
            End If

            mConceptosC.Item("45").Total = mImporte
            ' Only a non-zero amount with item 45's Cap2 at 0 gets the exempt split. Otherwise no
            ' exempt or taxable part is booked.
            If Not mImporte = 0 And mConceptosC.Item("45").Cap2 = 0 Then
                If mTope > 0 Then
                    ' When the amount plus this month's accumulated 45 exceeds the cap, mImporte
                    ' drops to the whole cap.
                    If (mImporte + mANUALESc.Item("45").AcumuladoMensual) > mTope Then mImporte = mTope
                End If
                ' Fractions above .5 round up and .5 or less round down: 123.6 becomes 124 and
                ' 123.5 becomes 123.
                If (mImporte - Int(mImporte)) > 0.5 Then
                    mImporte = Int(mImporte) + 1
                Else
                    mImporte = Int(mImporte)
                End If
                ' If Total plus what was already accumulated this month fits under the cap, all of
                ' Total is exempt, otherwise what is left of the cap is. Example: 1200 + 200 ≤ 1500, so 1200 is
                ' exempt and 0 goes to PGR1.
                Dim mIExtra = IIf((mConceptosC.Item("45").Total + mANUALESc.Item("45").AcumuladoMensual) <= mTope, mConceptosC.Item("45").Total, Math.Max(0, mTope - mANUALESc.Item("45").AcumuladoMensual))
                ' The exempt part goes to EX49 and is added to EXEN, and the rest of 45's Total
                ' goes to PGR1. Item 49 receives that Exento, with Gravado worked out from its own
                ' Total.
                mConceptosC.Item("EX49").Total = mIExtra
                mConceptosC.Item("EXEN").Total = mConceptosC.Item("EXEN").Total + mConceptosC.Item("EX49").Total
                mConceptosC.Item("PGR1").Total = mConceptosC.Item("PGR1").Total + (mConceptosC.Item("45").Total - mConceptosC.Item("EX49").Total)
                mConceptosC.Item("49").Exento = mIExtra
                mConceptosC.Item("49").Gravado = mConceptosC.Item("49").Total - mConceptosC.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Voucher complement (item 45A), fully taxable and added to PGR1. A captured Cap2 is an
    ''' amount. A captured Cap1 is a monthly amount prorated by days and capped at 30 bases.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mTrabaja As Double = 0
                Dim mDiasFalt As Double = 0
                Dim mDiasAus As Double = 0
                Dim mDiasInc As Double = 0

                ' The three locals are all 0, so this resets 45A to 0, and an uncaptured 45A adds
                ' nothing to PGR1.
                .Item("45A").Total = mDiasFalt + mDiasAus + mDiasInc
                Dim mTraba = mTRABAJADOR
                mTraba.LoadKardexBasico()
                Dim mDiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Days counted: DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. Example: 12 + 2 + 2 + 0
                ' − 1 + 0 = 15.
                Dim mNumDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                mNumDias = mNumDias - mCONCEPTOS.Item("DAUS").Total
                mNumDias = mNumDias + mCONCEPTOS.Item("DIASO").Total
                Dim mNumDiasA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mNumDiasA = mNumDiasA - mANUALES.Item("DAUS").AcumuladoMensual
                mNumDiasA = mNumDiasA + mANUALES.Item("DIASO").AcumuladoMensual

                Dim mTope = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' The cap is rounded to a whole amount. Example: a base of 108.57 gives 3257.1,
                ' which becomes 3257.
                mTope = Math.Round(mTope, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 900 over 15 days gives 900 / 30 × 15 = 450, well under the
                        ' cap. A Cap2 amount is not capped.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * mNumDias
                        If .Item("45A").Total > mTope Then .Item("45A").Total = mTope
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box payout (item 49Y). A captured Cap1 is the amount. Otherwise it is the "64"
    ''' balance when one exists, and without one the item keeps its Total.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box interest (item 49Z). Only a captured Cap1 sets the Total, and otherwise the item
    ''' is unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settlement tax step, handed to CalculaISRFiniquitoIncisoC. ProcesarCalculoFiniquito passes
    ''' the settlement's AplicaPagoSubs and calls this after the perception and exempt totals have
    ''' been taken.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                              , ByVal mPERIODO As CLS_PERIODO _
                                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO _
                , mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 copies perception 45 unless it is captured. A negative 45 gives 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund refund deduction (item 54B). A captured amount comes from the first non-zero of
    ''' Cap1, Cap2 and Cap3. Otherwise it is computed only when a "54" balance exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mAcumAnual = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' The "54" and "54A" balances, with "54A" counting as 0 when absent, plus
                        ' twice item 42, minus what 54B has already accumulated this year.
                        ' Example: 5000 + 5000 + 2 × 250 − 1000 = 9500.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - mAcumAnual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union fee (item 58). It is reset to 0 and then set from a captured Cap1. Otherwise it is set
    ''' only for category "S" workers with DVIG non-zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTope = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' A non-zero CuotaSindicalMonto is charged as a flat fee. Otherwise 3% of
                        ' the daily wage is charged per day worked. Example: DVIG 14 + DPEND 1 −
                        ' DAUS 1 = 14 days, giving 400 × 0.03 × 14 = 168.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                Dim mDiasTraba = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mDiasTraba
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58A applies only to companies "009" and "012", for category "S" workers with at
    ''' least one DNOM day.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAnuales_ = mANUALES
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' Without capture, it tops this month's accumulated 58A up to 69. Example:
                        ' 40 already taken gives 29. With 69 or more taken, the item is left as it
                        ' was.
                        If mAnuales_.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mAnuales_.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58B follows the same company, category and DNOM conditions as 58A.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAnuales_ = mANUALES
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' Tops this month's accumulated 58B up to 5. Example: 3 taken gives 2.
                        ' With 5 or more taken, the item is unchanged.
                        If mAnuales_.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mAnuales_.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 66 applies only when item 56 has a non-zero Total. A captured Cap1 is the amount.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAnuales_ = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        ' Otherwise it tops the bimonthly accumulated 66 up to
                        ' PolizaSeguroInfonavit, or charges 0 once that is reached. Example: a
                        ' policy of 15 with 10 taken gives 5.
                        If mAnuales_.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mAnuales_.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days (DINCAP) as absences of type "I". A captured Cap1 is used as is.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mFShtr As Date
                        Dim mFEhtr As Date
                        Dim mReg() As DataRow
                        Dim mDt As DataTable
                        Dim mAcum As Integer = 0
                        Dim mFiltro As String
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' TipoCorteIncapacidades "A" uses the period's cut-off dates, and any
                            ' other value uses its start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFShtr = .FechaCorteInicial
                                mFEhtr = .FechaCorteFinal
                            Else
                                mFShtr = .FechaInicial
                                mFEhtr = .FechaFinal
                            End If
                            ' A last movement date inside the window moves the start forward to
                            ' that date, so earlier incapacities are not counted.
                            If (mTRABAJADOR.FechaUltimoMov >= mFShtr) And (mTRABAJADOR.FechaUltimoMov <= mFEhtr) Then mFShtr = mTRABAJADOR.FechaUltimoMov
                            mDt = mTRABAJADOR.GetAusentismos
                            If mDt IsNot Nothing Then
                                mFiltro = "(fecha_ausentismo>=#" & Format(mFShtr, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFEhtr, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                mReg = mDt.Select(mFiltro)
                                mAcum = mReg.Length
                            End If
                            mCONCEPTOS.Item("DINCAP").Total = mAcum
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absence days (DIASF). A captured Cap1 is used as is. Otherwise the count is
    ''' done only when PagoVigencia is "NO", and in any other case the item keeps its values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mFiltro As String
                        Dim mAcum As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFShtr As Date
                            Dim mFEhtr As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFShtr = .FechaCorteInicial
                                mFEhtr = .FechaCorteFinal
                            Else
                                mFShtr = .FechaInicial
                                mFEhtr = .FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFShtr) And (mTRABAJADOR.FechaUltimoMov <= mFEhtr) Then mFShtr = mTRABAJADOR.FechaUltimoMov
                            ' Every gdtFALTAS row for the worker counts as one day, and the filter
                            ' has no date condition.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                            Dim mReg() As DataRow = gdtFALTAS.Select(mFiltro)
                            mAcum = mReg.Length
                            ' Payroll type "1" counts at most 6 days. Example: 8 rows give 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mAcum > 6 Then mAcum = 6
                            mCONCEPTOS.Item("DIASF").Cap1 = mAcum
                            mCONCEPTOS.Item("DIASF").Total = mAcum
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days (DVIG) for the settlement, reduced by vacation days and never below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try
            mTRABAJADORc = mTRABAJADOR
            With mPERIODO
                Dim mPeriodoc = mPERIODO
                With mCONCEPTOS
                    Dim mConceptosC = mCONCEPTOS
                    ' True when Cap1 is non-zero or the item is captured, and in that case Cap1 is
                    ' used as is.
                    If Not (mConceptosC.Item("DVIG").Cap1 = 0 And Not mConceptosC.Item("DVIG").Capturado) Then
                        mConceptosC.Item("DVIG").Total = mConceptosC.Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza Then
                            ' With PagoConfianza, a worker whose type is not "SA", in a month-end
                            ' period of 15 or more days who worked more than 15 days, is limited
                            ' to 15. Example: 16 worked and DVAC 2 give 13.
                            If mTRABAJADORc.TipoTrabajador.Trim <> "SA" And mPeriodoc.IsMesFin Then
                                If mPeriodoc.Dias >= 15 And mTRABAJADORc.DiasTrabajados > 15 Then
                                    mConceptosC.Item("DVIG").Total = (15 - mConceptosC.Item("DVAC").Total)
                                Else
                                    ' Otherwise worked days minus vacation days. Example: 10 − 2 =
                                    ' 8.
                                    mConceptosC.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mConceptosC.Item("DVAC").Total
                                End If
                            Else
                                mConceptosC.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mConceptosC.Item("DVAC").Total
                            End If
                        Else
                            mConceptosC.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mConceptosC.Item("DVAC").Total
                        End If
                    End If
                    If mConceptosC.Item("DVIG").Total < 0 Then mConceptosC.Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mMesAnt As Integer = .FechaCorteFinal.Month.ToString - 1
                        Dim mEjercicio As Integer = .FechaCorteFinal.Year.ToString
                        If mMesAnt <= 0 Then
                            mMesAnt = 12
                            mEjercicio = mEjercicio - 1
                        End If
                        Dim mFI As Date = CDate("23/" & mMesAnt & "/" & mEjercicio)
                        Dim mFF As Date = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)

                        Dim mDt = mTRABAJADOR.GetAusentismos
                        Dim mDiasAus As Integer = 0
                        If mDt IsNot Nothing Then
                            ' Counts one day per absence of types F, I, O, P, R, S or PE between
                            ' the period's cut-off dates.
                            Dim mFiltro = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            mDiasAus = mDt.Select(mFiltro).Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = mDiasAus
                        ' DVIG is reduced by these days, with a floor of 0. Example: DVIG 15 and
                        ' DAUS 3 give 12.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net pay rounded to a whole amount, with the rounding difference moved into deductions.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds halves to even. Example: PERC 10500.37 − DEDU 1200 gives
                ' 9300.37, so TOTA is 9300, REDO 0.37 and DEDU 1200.37. A net of 9300.62 gives
                ' TOTA 9301 and REDO −0.38, which lowers DEDU.
                Dim mImporte = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedo = .Item("TOTA").Total - mImporte
                mRedo = Math.Round(mRedo, 2)
                .Item("REDO").Total = mRedo
                .Item("TOTA").Total = mImporte
                ' After this, PERC − DEDU equals the rounded TOTA.
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Handed to EXENTOS_INDEMNIZACION_G_, which runs after items 32, 32A, 32B and 33 have their
    ''' totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement calculation in a fixed order, changing mCONCEPTOS in place: day
    ''' counters, perceptions, perception totals, deductions and tax, provisions, and final totals.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mFINIQUITO As CLS_FINIQUITO _
                                        , ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters run first because the perceptions and deductions below read DVIG, DNOM,
            ' DVAC, DAUS, SEPD and DPEND.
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
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count applies only to periods whose category is "SEMANAL".
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs before p_21_PRIMA_VACACIONAL_, so the DVAC value and the item 21 Cap1 and
            ' Capturado it may set are already in place.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after items 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Runs after p_42_FondoAhorro because both fund payouts add item 42's Total. Item 44
            ' comes before 44A because 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Runs after the day counters, because it reads DVIG, DNOM, SEPD and DPEND.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception, exempt and taxable totals are taken only after every perception method
            ' has written its item and its PGR1 share.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax runs once the perception totals and deductions are in place.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit deduction and d_66_SEGURO_VIVIENDA_FIN_, which reads item 56, run
            ' only when DVIG is positive.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed again here, after the deductions and provisions, before DEDU and
            ' the payment record.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Unlike the individual methods, this one rethrows after showing the error, so the
            ' caller sees the failure.
            Throw
        End Try
    End Sub

End Class
End Namespace
