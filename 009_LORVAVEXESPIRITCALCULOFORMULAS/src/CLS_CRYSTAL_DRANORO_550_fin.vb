' Works out a worker's settlement one concept at a time. Each method reads captured inputs
' (Capturado and Cap1 to Cap3), the daily wage, the settlement dates and global parameters, then
' writes Total into the shared concepts collection, keyed by concept code, along with the exempt
' and taxed split for most earnings. That collection carries results between methods, so later
' ones read totals written earlier: EX10 before 17 and 18, the DVAC and concept 21 values set by
' 20A, concept 42 for the savings-fund amounts, 45 for 53, and the day counters for the vouchers.
' Taxed parts of several earnings build up in PGR1. ProcesarCalculoFiniquito fixes the order: day
' counters, earnings, indemnities and their exemption, subtotals, deductions with tax, provisions
' and final totals. Every method in the class traps its own exceptions and shows them in a message
' box, keeping whatever it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Data
Imports System.Windows.Forms

''' <summary>
''' Settlement (finiquito) formulas layered on CLS_CRYSTAL_DRANORO_550. These are declared as Functions
''' but return no value; each one writes Total, Cap1 to Cap3, Exento and Gravado into the concepts
''' collection, and most add their taxed part to PGR1.
''' </summary>
Public Class CLS_CRYSTAL_DRANORO_550_fin
    Inherits CLS_CRYSTAL_DRANORO_550


    Dim OPERACION As String

    ''' <summary>
    ''' Computes overtime concepts 10 and 11 and the further overtime concepts 17 and 18, each from
    ''' a captured count in Cap1 or a captured amount in Cap2. The exemption for 10, 17 and 18 comes
    ''' out of one shared cap, used in that order, so each later concept only gets what EX10 and
    ''' EX17 left. Whatever is not exempt is added to PGR1, and concept 11 is fully taxed.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are zeroed up front. 17, 18, EX17 and EX18 keep any earlier
                ' Total until their own block recomputes them, and the 17 and 18 blocks read EX10
                ' and EX17 as they stand at that point.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Multiplier on the exemption cap, taken from concept 10's Cap1 and reused for 17
                ' and 18: below 9 gives 1, 9 or more gives 2. With a base of 100 the cap is 100 ×
                ' 5 × 1 = 500 when Cap1 is 8, and 1,000 when Cap1 is 10.
                Dim mValor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                'Horas Extras
                If .Item("10").Capturado Then
                    ' Cap1 holds hours, paid at double an hourly rate taken as the daily wage over
                    ' 8. With a daily wage of 400 and Cap1 = 3: 400 / 8 = 50, × 2 = 100 per hour,
                    ' × 3 = 300. When Cap1 and Cap2 are both nonzero, or both zero, neither branch
                    ' runs and Total stays 0 from the reset.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    ' A captured amount in Cap2 becomes the total directly, with no wage
                    ' calculation.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Cap on the exempt part: the UMA daily value when the concept's Exento_UMA
                    ' flag is set, otherwise the minimum wage, times 5 and times mValor.
                    Dim mEXENTO As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mValor
                    ' A worker whose daily wage is at or below the minimum wage has the whole
                    ' amount exempt and adds nothing to PGR1; the cap plays no part in this case.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the total is exempt if that half fits under
                        ' the cap, and the other half is taxed. With a cap of 500, a total of 300
                        ' gives 150 exempt and 150 to PGR1. A total of 1,200 has a half of 600,
                        ' which is over the cap, so 500 is exempt and 700 goes to PGR1.
                        If .Item("10").Total / 2 <= mEXENTO Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mEXENTO
                            .Item("PGR1").Total += (.Item("10").Total - mEXENTO)
                            .Item("10").Exento = mEXENTO
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                'Horas Festivas
                If .Item("11").Capturado Then
                    ' Concept 11 pays triple the hourly rate on Cap1 and is fully taxed, so all of
                    ' it goes to PGR1. With a daily wage of 400 and Cap1 = 2: 400 / 8 × 3 = 150
                    ' per hour, × 2 = 300.
                    .Item("11").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'Horas Extras 100
                If .Item("17").Capturado Then
                    ' Unlike concept 10, Cap1 here is multiplied by twice the full daily wage, not
                    ' an hourly rate: a daily wage of 400 and Cap1 = 1 give 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' Same cap formula as for concept 10, but using concept 17's own Exento_UMA
                    ' flag; mValor still comes from concept 10's Cap1.
                    Dim mEXENTO As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mValor
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared with concept 10, so half of 17 plus what EX10 already
                        ' used must fit. With a cap of 500, EX10 = 150 and a 17 total of 800: 400
                        ' + 150 = 550 exceeds 500, so EX17 = 500 − 150 = 350 and 800 − 350 = 450
                        ' goes to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mEXENTO Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mEXENTO - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mEXENTO - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                'Horas Extras 200
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    ' Cap again uses this concept's own Exento_UMA flag, with mValor from concept
                    ' 10.
                    Dim mEXENTO As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mValor
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Both earlier exempt amounts now count against the cap. With a cap of
                        ' 500, EX10 = 150, EX17 = 200 and an 18 total of 400: 200 + 350 = 550
                        ' exceeds 500, so EX18 = 500 − 150 − 200 = 150 and 250 is added to PGR1.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mEXENTO Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mEXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mEXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            ' On an exception, the totals and splits already written for earlier concepts stay as
            ' they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 as days × daily wage × gPARAMS02.PrimaDominical, with Cap2 taking
    ''' priority over Cap1 as the day count. The exempt part is one UMA or minimum-wage day per
    ''' counted day, and the excess goes to PGR1. The Cap1 path can be blocked by worker type,
    ''' department, position or a DOMINGO rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The concept is processed when anything was entered for it: a nonzero Cap1 or
                ' Cap2, or the Capturado flag. If only Capturado is set and both caps are 0,
                ' nothing is computed.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Cap2 is a count of days here, not an amount. With Cap2 = 2, a daily wage
                        ' of 400 and a PrimaDominical of 0.25: 2 × 400 × 0.25 = 200.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim _exento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'A partir del fallo de la contradicción de tesis (56/2017)
                        If .Item("19").Total > (_exento * .Item("19").Cap2) Then
                            ' The exempt ceiling scales with the day count. With a base of 100 and
                            ' Cap2 = 2 the ceiling is 200, so a total of 200 is fully exempt. At a
                            ' daily wage of 1,000 the total would be 500, split into 200 exempt
                            ' and 300 to PGR1.
                            .Item("EX19").Total = (_exento * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (_exento * .Item("19").Cap2))
                            .Item("19").Exento = (_exento * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    Else
                        ' The Cap1 path runs only when Cap2 is zero. Each block below clears
                        ' Capturado and leaves the method at once, without writing Total, Exento
                        ' or Gravado, so any earlier values of concept 19 stay in place.
                        If .Item("19").Cap1 <> 0 Then
                            ' InStr returns the position of the worker's code inside the parameter
                            ' string, and any nonzero position counts as True. This makes the test
                            ' a substring match: a code that appears inside a longer entry in the
                            ' list also blocks the payment.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same substring test against the department list, then against the
                            ' position list.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is DOMINGO gets nothing on
                            ' this path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            'Calcula Prima Dominical Normal
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Same ceiling rule as the Cap2 path, with Cap1 as the day count.
                            Dim _exento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            'A partir del fallo de la contradicción de tesis (56/2017)
                            If .Item("19").Total > (_exento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (_exento * .Item("19").Cap1)
                                .Item("PGR1").Total += (.Item("19").Total - (_exento * .Item("19").Cap1))
                                .Item("19").Exento = (_exento * .Item("19").Cap1)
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

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20A, then passes its day count to DVAC and to concept 21. A captured value
    ''' pays Cap1 days × daily wage, or the Cap2 amount. Otherwise days accrue from the last
    ''' anniversary to the leave date at PrestacionVacaciones / 365 per day. Key F09 instead takes a
    ''' day factor from FactoresDiferentes by seniority. The result is fully taxed.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        'Vacaciones Proporcionales
        With mCONCEPTOS
            Try
                ' Captured path: Cap1 as days takes priority, and Cap2 is used as an amount only
                ' when Cap1 is 0. The whole total is taxed and added to PGR1.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Clearing concept 21 here lets the block after this If refill 21's Cap1 from
                    ' 20A's days, unless 21 has a nonzero Cap3. The premium then follows the
                    ' computed days rather than an earlier capture.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mAcumulado As Double = 0
                        ' The accrual starts at the date fnUltimoAniversario returns for the hire
                        ' date. When that date lies after the leave date, it is moved back one
                        ' year.
                        Dim mAntiguedadFechaInicial As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mAntiguedadFechaInicial Then
                            mAntiguedadFechaInicial = DateAdd(DateInterval.Year, -1, mAntiguedadFechaInicial)
                        End If


                        ' DateDiff counts whole days between the two dates, and the + 1 counts
                        ' both ends; the week arguments have no effect on a day count. A start
                        ' equal to the leave date gives 1 day.
                        Dim _diasagag As Integer = CInt(DateDiff(DateInterval.Day, mAntiguedadFechaInicial, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)

                        ' Calculates the number of days traversed 
                        ' between the two dates (+1)

                        Dim mFacDia As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        ' Accrued days are PrestacionVacaciones / 365 for each day of the span.
                        ' With PrestacionVacaciones 12 over 146 days: 12 / 365 × 146 = 4.8 days,
                        ' or 1,920 at a daily wage of 400.
                        Dim value As Double = mAcumulado
                        value += (mFacDia * _diasagag)
                        Dim mImporte = value * mTRABAJADOR.SueldoDiario

                        Dim mPrima = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count, which is then copied to DVAC and to
                        ' concept 21.
                        .Item("20A").Cap1 = value
                        .Item("20A").Total = mImporte
                        .Item("PGR1").Total += mImporte
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' Under F09, concept 20A is the table factor times the daily wage. Unlike
                        ' the two other paths, this one adds nothing to PGR1.
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            ' Seniority in whole years is the inclusive day count divided by 365
                            ' with integer division, raised to 1 when it comes out as zero. For
                            ' 800 days: 800 \ 365 = 2. For 200 days the result is 0, which is
                            ' raised to 1.
                            Dim _años As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            _años = _años \ 365
                            _años = Convert.ToInt32(Decimal.Truncate(_años))
                            _años = IIf(_años <= 0, 1, _años)
                            Dim mFacDia As Double = 0
                            ' F09 uses the per-seniority VACACIONES_DIF factor instead of accrual.
                            ' A Nothing or empty table or a null column leaves the factor at 0.
                            ' Seniority is at least 1 year.
                            Dim mDifFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", _años)
                            Dim fRow As DataRow
                            If Not (mDifFactores Is Nothing) AndAlso mDifFactores.Rows.Count > 0 Then
                                ' The first row holds the factor for this seniority.
                                fRow = mDifFactores.Rows(0)
                                mFacDia = IIf(Not IsDBNull(fRow.Item("VACACIONES_DIF")), fRow.Item("VACACIONES_DIF"), 0)
                            End If
                            .Item("20A").Cap1 = mFacDia
                            .Item("20A").Total = mFacDia * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If
                End If

                ' DVAC receives 20A's day count whichever path ran. p_45A_ComplementoVales_FIN_
                ' adds DVAC into its day total.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 is filled only when Cap3, Cap1 and Capturado are all empty. Setting
                ' Capturado to True sends p_21_PRIMA_VACACIONAL_FIN_ to its captured branch, with
                ' 20A's days in Cap1.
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
    ''' Pays concept 20B as balance days × daily wage, all taxed. The balance is the captured Cap1
    ''' or, when PagaVac is "SI", the SALDO of the worker's first row in gdtVACACIONESSALDOS; with
    ''' neither, every field ends at 0. Nothing is added to PGR1 here.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)
        'Liquidación de Saldo de Vacaciones
        Try
            With mCONCEPTOS
                Dim mRow() As DataRow
                ' These locals are Integers, so a fractional captured Cap1 is rounded when stored
                ' in _saldo, and the row values are converted the same way.
                Dim _saldo As Integer = 0
                Dim _prestacion As Integer = 0
                Dim _duracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' On the captured path only the balance is taken. PRESTACION and DURACION stay
                    ' 0, so the writes after the If clear any captured Cap2 and Cap3.
                    _saldo = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the key stays a valid
                        ' string literal inside the DataTable filter. Only the first matching row
                        ' is read, and with no match the balance stays 0.
                        mRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If mRow.Length > 0 Then
                            _saldo = mRow(0).Item("SALDO")
                            _prestacion = mRow(0).Item("PRESTACION")
                            _duracion = mRow(0).Item("DURACION")
                            .Item("20B").Cap1 = _saldo
                            .Item("20B").Cap2 = _prestacion
                            .Item("20B").Cap3 = _duracion
                        End If
                    End If
                End If
                ' These writes repeat those in the lookup branch and apply on every path, leaving
                ' 20B's Cap fields equal to the three locals. A balance of 6 days at a daily wage
                ' of 400 gives 2,400, all taxed.
                .Item("20B").Cap1 = _saldo
                .Item("20B").Cap2 = _prestacion
                .Item("20B").Cap3 = _duracion
                .Item("20B").Total = _saldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Chooses between two inherited calculations for concept 21: the captured one when 21 is
    ''' flagged as captured or has a Cap3, otherwise the proportional one.
    ''' p_20A_VacacionesProporcion runs just before and may set Capturado on 21, which sends it down
    ''' the captured branch.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES


                            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 in one of three ways. It takes a captured amount (Cap1, else Cap2), or
    ''' the days accrued this year less certain absences at PrestacionAguinaldo / 365 per day, or,
    ''' under F09, a whole-day factor from FactoresDiferentes. It then splits the amount against a
    ''' yearly exemption of 30 base days less the EX30 already used in the year. Nothing is added to
    ''' PGR1 here.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                'Aguinaldo
                If .Item("30").Capturado Then
                    ' A captured Cap1 is an amount here, not a day count as in 20A. Cap2 is used
                    ' only when Cap1 is 0.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Accrual starts on January 1 of the year of the leave date, or on the
                        ' hire date if that is later.
                        Dim mAntiguedadFechaInicial As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        If mFINIQUITO.FechaIngreso >= mAntiguedadFechaInicial Then
                            mAntiguedadFechaInicial = mFINIQUITO.FechaIngreso
                        End If
                        'Si diferentes tipos de ausentismo afectan no pago de Aguinaldo, en lugar de obtenerlos 1 por 1
                        'entonces se sacan una vez y se recorren las veces que sea necesario
                        Dim mTablaAus As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mFiltroAus As String
                        Dim _diasausentismos As Integer
                        ' Absences of types F, P, X and S within the accrual span reduce the days,
                        ' and each matching row counts as one day. Without an absence table the
                        ' count stays 0.
                        If Not (mTablaAus Is Nothing) Then
                            'Definiendo el nuevo filtro para los días de ausentismos
                            mFiltroAus = "(fecha_ausentismo>=#" & Format(mAntiguedadFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                         "(tipo_ausentismo IN ('F','P','X','S'))"
                            ' The filter compares fecha_ausentismo with the accrual span as # date
                            ' literals in month/day/year order.
                            _diasausentismos = mTablaAus.Select(mFiltroAus).Length
                        End If
                        ' Inclusive day count minus absences. 200 days with 10 absences leave 190.
                        ' A PrestacionAguinaldo of 15 then gives 15 / 365 × 190 ≈ 7.81 days, about
                        ' 3,123.29 at a daily wage of 400.
                        Dim _diasagag As Integer = CInt(DateDiff(DateInterval.Day, mAntiguedadFechaInicial, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1) - _diasausentismos
                        Dim mFacDia As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim _diastotales As Integer = _diasagag
                        Dim mAguinaldo As Double = mFacDia * _diastotales * mTRABAJADOR.SueldoDiario
                        ' Cap1 stores the accrued days, not the amount.
                        .Item("30").Cap1 = mFacDia * _diastotales
                        .Item("30").Total = mAguinaldo
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            'El monto del aguinaldo debe ser igual a la suma de aguinaldo diferencia + aguinaldo normal.
                            'La parte del normal ya se calcula con la fórmula del sistema

                            Dim _años As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            ' Same whole-year seniority rule as in 20A: inclusive days \ 365, at
                            ' least 1.
                            _años = _años \ 365
                            _años = Convert.ToInt32(Decimal.Truncate(_años))
                            _años = IIf(_años <= 0, 1, _años)
                            ' Declared Integer here, unlike the Double in 20A, so a fractional
                            ' AGUINALDO_DIF is rounded to whole days on assignment. With no row or
                            ' a null column, the factor and the amount stay 0.
                            Dim mFacDia As Integer = 0
                            Dim mDifFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", _años)
                            Dim fRow As DataRow
                            If Not (mDifFactores Is Nothing) AndAlso mDifFactores.Rows.Count > 0 Then
                                fRow = mDifFactores.Rows(0)
                                mFacDia = IIf(Not IsDBNull(fRow.Item("AGUINALDO_DIF")), fRow.Item("AGUINALDO_DIF"), 0)
                            End If
                            .Item("30").Cap1 = mFacDia
                            .Item("30").Total = mFacDia * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                'Calcular exentos, primero traer UMA
                Dim _mExento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The yearly exemption is 30 days of UMA or minimum wage, less the EX30 already
                ' accumulated this year in the annual concepts, then floored at 0. With a base of
                ' 100: 3,000 − 1,000 already used leaves 2,000. A total of 3,123.29 then splits
                ' into 2,000 exempt and 1,123.29 taxed.
                _mExento -= mANUALES.Item("EX30").AcumuladoAnual
                _mExento = IIf(_mExento < 0, 0, _mExento)
                ' Three cases. A total above a positive remaining cap takes the cap as its exempt
                ' part. A total within the cap is fully exempt. A used-up cap of 0 leaves the
                ' whole total taxed.
                If .Item("30").Total > _mExento And _mExento > 0 Then
                    .Item("EX30").Total = _mExento
                    .Item("30").Exento = _mExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    If .Item("30").Total <= _mExento And _mExento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        If _mExento = 0 Then
                            .Item("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32 from one source picked in priority order, writing the day count to Cap1
    ''' and the amount to Total. No exempt split is written here; the driver calls
    ''' c_EXENTOS_INDEMNIZACION_ after the indemnity concepts. Key F05 ignores the captured inputs
    ''' and prices the days at Cap3 instead of the daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' Captured: Cap1 as days × daily wage comes first, then Cap2 or Cap3 as a flat
                    ' amount, else 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                ElseIf Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' Settlement data in priority order: a fixed AntiguedadMonto (Cap1 then
                    ' derived as days), IndemnizacionMeses × 30 days, IndeminizacionDias, then
                    ' AntiguedadDias. Three months at a daily wage of 400 give Cap1 = 90 and Total
                    ' = 36,000. When all four are 0 nothing is written.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    'Cuando es el finiquito laboral se calcula sobre el salario base o el que se indique en la captura.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Same priority as the branch above, with Cap3 as the daily salary. With
                        ' Cap3 = 500, 90 days give Total = 45,000, and a fixed amount of 10,000
                        ' gives Cap1 = 20.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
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
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from a number of years: the captured years in Cap1 with the amount in
    ''' Cap2, or AntiguedadDias / 365 rounded up once the fraction reaches 0.49. For key F03, or for
    ''' a worker Antiguedad of 15 or more, the amount is then replaced by an Antiguedad-based day
    ''' count × daily wage, even over a captured amount. The result is fully taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        'Tres Veces el salario diario integrado por año de servicios prestados
        'primer párrafo del articulo 50 de la ley federal del trabajo vigente
        'Solo cuando sea el termino por la extrrucion de la empresa
        'Debe de ser igual a 20 (Veinte días por año)
        'Tres veces el salario diario integrado por situaciones que no sean extrucion de empresa.

        Try
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mAñosTrabajados As Double
            With mCONCEPTOS.Item("32A")
                If .Capturado Then
                    ' Captured: Cap1 is the year count used by the checks below, and Cap2 becomes
                    ' Total directly.
                    mAñosTrabajados = .Cap1
                    mCONCEPTOS.Item("32A").Total = .Cap2
                Else
                    ' 1,000 days / 365 = 2.74; the fraction 0.74 is at least 0.49, so the count
                    ' becomes 3 years. 900 days = 2.466; the fraction is below 0.49, so the
                    ' fractional 2.466 is kept rather than truncated.
                    mAñosTrabajados = mFINIQUITO.AntiguedadDias
                    mAñosTrabajados = mAñosTrabajados / 365
                    'Se modifica al 0.49, siempre y cuando sea mayor a un año, está contemplado
                    If (mAñosTrabajados - Convert.ToDouble(Decimal.Truncate(mAñosTrabajados))) >= 0.49 Then
                        mAñosTrabajados = Convert.ToDouble(Decimal.Truncate(mAñosTrabajados) + 1)
                    Else
                        mAñosTrabajados = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
            End With
            ' Either rule needs more than 0 years. Both assign the same values, so meeting both
            ' gives the same result as meeting one. Cap1 becomes years × Antiguedad × 365 and
            ' Total that many daily wages: 3 years, an Antiguedad of 2 and a daily wage of 400
            ' give Cap1 = 2,190 and Total = 876,000.
            If mAñosTrabajados > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mAñosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mAñosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' When neither rule applies and nothing was captured, Total keeps its earlier value,
            ' and the split below still marks all of it taxed.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32B is set only from a captured Cap1. Otherwise it is left as it was, and no exempt
    ''' or taxed split is written.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Computes concept 33 with the daily wage capped at twice the UMA or minimum wage, chosen by
    ''' AplicaUma = "SI". A captured Cap1 is taken as days at the capped wage, and a captured Cap2
    ''' as an amount. Without capture it is computed only for key F03 or a worker Antiguedad of 15
    ''' or more, as capped wage × PrimaAntiguedad × rounded years. No exempt split is written here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mAplicaUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a base of 100, a daily wage of 400 exceeds 200, so 200 is used and 12
                    ' days give 2,400. A daily wage of 150 is used as it is.
                    If mTRABAJADOR.SueldoDiario > (mAplicaUMA * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mAplicaUMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim mAños As Double = mFINIQUITO.Antiguedad
                    ' Years come from the settlement's Antiguedad, rounded up when the fraction is
                    ' 0.49 or more and truncated otherwise: 4.6 gives 5, 4.3 gives 4.
                    If (mAños - Convert.ToDouble(Decimal.Truncate(mAños))) >= 0.49 Then
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños) + 1)
                    Else
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños))
                    End If
                    ' Cap1 records PrimaAntiguedad, the per-year multiplier. With the wage capped
                    ' at 200, PrimaAntiguedad 12 and 5 years: 200 × 12 × 5 = 12,000.
                    If mTRABAJADOR.SueldoDiario > (mAplicaUMA * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mAplicaUMA * 2) * mFINIQUITO.PrimaAntiguedad * mAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAños
                    End If
                End If
                ' Same calculation as the F03 block; when both apply it runs twice with identical
                ' results. Without capture and with neither condition, Total keeps its earlier
                ' value.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim mAños As Double = mFINIQUITO.Antiguedad
                    If (mAños - Convert.ToDouble(Decimal.Truncate(mAños))) >= 0.49 Then
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños) + 1)
                    Else
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños))
                    End If
                    If mTRABAJADOR.SueldoDiario > (mAplicaUMA * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mAplicaUMA * 2) * mFINIQUITO.PrimaAntiguedad * mAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAños
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 40B, a captured Cap1 replaces Total. Captured or not, whatever Total then holds
    ''' is added to PGR1 and marked fully taxed. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and adds
    ''' to this same total.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 41A, a captured Cap2 wins over Cap1, and the amount is copied into 53E. Whatever
    ''' Total then holds is added to PGR1 and marked fully taxed, captured or not.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' IIf evaluates both arguments before choosing. Both are plain reads here,
                    ' giving Cap2 when it is nonzero, otherwise Cap1.
                    .Item("41A").Total = IIf(.Item("41A").Cap2 <> 0, .Item("41A").Cap2, .Item("41A").Cap1)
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
    ''' For concept 41C, a captured Cap1 counts days at the daily wage. Two days at 400 give 800:
    ''' 40B grows by 800, and PGR1 receives the 800 once, through 41C's own addition.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' The captured 41C amount is added to 40B, wholly taxable. Since 40B runs
                    ' first, the 40B amount already added to PGR1 stays there.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' Unconditional, so a 41C Total that was already present is also added to PGR1
                ' even without capture.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 44 as a captured amount (first nonzero of Cap1 to Cap3), or as the balance
    ''' of saldo 54 plus this period's concept 42. The whole amount is exempt, and EX44 is set to
    ''' it. p_44A_LiquidacionFondoAhorroEmpresa adds to EX44, so this method must run first for EX44
    ''' to hold both amounts.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                ' Captured amounts are wholly exempt; Gravado is not written here.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' A Nothing entry for 54 is treated as no balance, and Total and Exento then
                    ' keep their earlier values before concept 42 is added. A balance of 5,000 and
                    ' a concept 42 of 200 give 5,200, both as total and as exempt.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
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
    ''' Same as concept 44 but for 44A, using balance 54A. EX44 grows with += instead of being
    ''' replaced.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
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
    ''' Computes concept 45 for the settlement's days and copies it into 49 and EX49, which hold the
    ''' exempt split. Days come from DNOM when it is set, else from DVIG, plus SEPD and DPEND. The
    ''' exempt ceiling is one UMA or minimum-wage day per day. A captured Cap1 is taken as wholly
    ''' exempt, with no ceiling.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                ' mDias is an Integer, so fractional day totals are rounded on assignment. DNOM
                ' wins whenever it is nonzero, DVIG is used only when DNOM is 0, and with both at
                ' 0 the base is 0 before SEPD and DPEND are added.
                Dim mDias As Integer
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    mDias = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    mDias = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    mDias = .Item("DNOM").Total
                End If
                mDias += .Item("SEPD").Total + .Item("DPEND").Total
                ' The ceiling is built as 30 days and scaled back per day, which amounts to one
                ' base day per counted day: a base of 100 and 15 days give 1,500.
                Dim mEXENTO As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mEXENTO = (mEXENTO / 30) * mDias
                Dim mTotalVales As Double = 0
                ' Total is reset to 0 before either branch.
                .Item("45").Total = mTotalVales
                If .Item("45").Capturado Then
                    mTotalVales = .Item("45").Cap1
                    .Item("45").Total = mTotalVales
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mTotalVales
                    .Item("49").Exento = mTotalVales
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    ' The rate is ValesDespensaSp for worker types starting with S, else
                    ' ValesDespensaCp. A daily wage of 400, 15 days and a rate of 0.1 give 600,
                    ' under a 1,500 ceiling, so all 600 is exempt.
                    Dim mValesDespensa As Double = IIf(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S", gPARAMS02.ValesDespensaSp, gPARAMS02.ValesDespensaCp)
                    mTotalVales = mTRABAJADOR.SueldoDiario * mDias * mValesDespensa
                    .Item("45").Total = mTotalVales
                    Dim mTotExento As Double = IIf(.Item("45").Total <= mEXENTO, .Item("45").Total, mEXENTO)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mTotExento
                    .Item("49").Exento = mTotExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A from captured input only. Cap2 is taken as a flat amount. Otherwise,
    ''' for company 005 at month end in branch 005 or 012, Cap1 is prorated over the period's days
    ''' and capped at 30 rounded base days; any other case leaves 0. The result is added to PGR1 and
    ''' fully taxed.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                'carga el kardex del trabajador
                mTRABAJADOR.LoadKardexBasico()
                Dim mDiasMesCompleto As Double = 0
                Dim mDias As Double
                ' Retrieves the number of days in an entire month
                mDiasMesCompleto = Date.DaysInMonth _
                (DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' Days for the proration: DVIG, DVAC, SEPD and DPEND, less DAUS, plus DIASO. DVAC
                ' here is the day count p_20A_VacacionesProporcion copied from 20A.
                mDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDias -= .Item("DAUS").Total
                mDias += .Item("DIASO").Total

                Dim mDiasMesNormal As Double
                mDiasMesNormal = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + _
                               mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDiasMesNormal -= mANUALES.Item("DAUS").AcumuladoMensual
                mDiasMesNormal += mANUALES.Item("DIASO").AcumuladoMensual


                ' The ceiling is 30 days of UMA or minimum wage, chosen by AplicaUma = "SI" and
                ' rounded to a whole amount. It applies only on the Cap1 path, not to a Cap2
                ' amount.
                Dim mEXENTO As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mEXENTO = Math.Round(mEXENTO, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            'Operadores
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Category C prorates over a flat 30 days; other categories
                                ' prorate over the calendar days of the month containing the
                                ' period's start. With Cap1 = 900 and 15 days, category C gets 900
                                ' / 30 × 15 = 450, and others in a 31-day month get 900 / 31 × 15
                                ' ≈ 435.48.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDias
                            Else
                                'ADMN, Paltas, Eventuales.
                                .Item("45A").Total = (.Item("45A").Cap1 / mDiasMesCompleto) * mDias
                            End If
                        End If
                        ' Same proration for branch 012. The two blocks differ only in the branch
                        ' key, so at most one applies.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                            'Operadores
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDias
                            Else
                                'ADMN, Paltas, Eventuales.
                                .Item("45A").Total = (.Item("45A").Cap1 / mDiasMesCompleto) * mDias
                            End If
                        End If
                        ' The ceiling applies to whatever the proration left, including 0 when no
                        ' block matched.
                        .Item("45A").Total = IIf(.Item("45A").Total > mEXENTO, mEXENTO, .Item("45A").Total)
                    End If
                End If
                ' Runs whether or not 45A was captured; without capture, Total is still 0 from the
                ' reset at the top.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 49Y as a captured amount (first nonzero of Cap1 to Cap3), or as the balance
    ''' of saldo 64 when one is present. Otherwise Total is left as it was. No exempt split is
    ''' written.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from captured input, the first nonzero of Cap1 to Cap3. Without
    ''' capture, Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the settlement tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the
    ''' same arguments. It is Overridable, so a subclass can substitute its own. The driver passes
    ''' mFINIQUITO.AplicaPagoSubs as the last argument.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal AplicaPagoSubs As Boolean)

        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 53 as a captured Cap1, or as concept 45's total floored at 0.
    ''' p_45_ValesDespensa_FIN must therefore run first, which the driver arranges.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Computes concept 54B as a captured amount (first nonzero of Cap1 to Cap3). Otherwise it is
    ''' the balances of saldos 54 and 54A, plus twice concept 42, less what 54B has accumulated this
    ''' year: 5,000 + 5,000 + 2 × 200 − 1,000 = 9,400. Without capture and without a 54 balance,
    ''' Total is left as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim mMontoPagoFondoAhorroTrab As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - mMontoPagoFondoAhorroTrab
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 58 after resetting it to 0. It takes a captured Cap1, or, only when DVIG is
    ''' nonzero, either a fixed CuotaSindicalMonto or a company-specific amount.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        If mCONCEPTOS.Item("DVIG").Total <> 0 Then
                            ' VB evaluates And before Or, so this test reads: (category S And a
                            ' nonzero amount And a company outside the list) Or (company 005 And a
                            ' branch other than 005). The second part alone is enough, whatever
                            ' the category or amount. And and Or do not short-circuit, so every
                            ' part is evaluated.
                            If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                                (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And _
                                  .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And _
                                   .ClaveCompania.Trim <> "009") Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ' For category S workers who did not get the fixed amount, company 003
                            ' pays 3% of the daily wage per DNOM day: 400 × 0.03 × 15 = 180.
                            ' Company 009 with DNOM days pays twice CuotaSindicalMonto less 58A's
                            ' monthly accumulation: 2 × 100 − 50 = 150. Other companies stay at 0.
                            ElseIf .CategoriaFactor.Trim = "S" Then
                                If .ClaveCompania.Trim = "003" Then
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                    mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 58A for companies 009 or 012, category S, with at least one DNOM day. It
    ''' takes a captured Cap1, or the shortfall of the monthly accumulation below 69: an
    ''' accumulation of 40 gives 29. At 69 or more, or outside these conditions, Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as 58A with a monthly target of 5: an accumulation of 2 gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    If mANUALES.Item("58B").AcumuladoMensual < 5 Then


                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is charged only when concept 56 has a total; otherwise it is forced to 0.
    ''' Captured: the first nonzero of Cap1 to Cap3, else 0, since the last branch reads a Cap1 that
    ''' is 0 there. Without capture: the shortfall of the bimonthly accumulation below
    ''' PolizaSeguroInfonavit, so 15 − 10 = 5, or 0 once the target is reached. The driver calls it
    ''' only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        Else
                            If .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            Else
                                If .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            End If
                        End If
                    Else
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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
    ''' Concept 99 is set only from a captured Cap1; otherwise it is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim _diasincapacidad As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    Dim mFechaInicioAusentismo As Date
                    Dim mFechaFinAusentismo As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicioAusentismo = mPERIODO.FechaCorteInicial
                        mFechaFinAusentismo = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicioAusentismo = mPERIODO.FechaInicial
                        mFechaFinAusentismo = mPERIODO.FechaFinal
                    End If


                    ''Para el caso de los ingresos de baja y alta del mismo periodo
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicioAusentismo And mTRABAJADOR.FechaUltimoMov <= mFechaFinAusentismo Then
                        ' When the worker's last movement falls inside the window, counting starts
                        ' from that date, so days before a leave and re-entry within the same
                        ' period are not counted.
                        mFechaInicioAusentismo = mTRABAJADOR.FechaUltimoMov
                    End If
                    Dim mTablaAus As DataTable = mTRABAJADOR.GetAusentismos
                    Dim mFiltroAus As String
                    If Not (mTablaAus Is Nothing) Then
                        'Definiendo el nuevo filtro para los días de ausentismos
                        mFiltroAus = "(fecha_ausentismo>=#" & Format(mFechaInicioAusentismo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFinAusentismo, "MM/dd/yyyy") & "#) AND " & _
                                     "(tipo_ausentismo IN ('I'))"
                        ' Each matching row counts as one day; without an absence table the count
                        ' stays 0.
                        _diasincapacidad = mTablaAus.Select(mFiltroAus).Length
                    End If

                    .Item("DINCAP").Total = _diasincapacidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DIASF as a captured Cap1. Otherwise, only when PagoVigencia is "NO", it is the
    ''' number of rows for this worker in gdtFALTAS, capped at 6 for payroll type 1: 8 rows give 6
    ''' for type 1 and 8 for other types. When PagoVigencia is not "NO", Total is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim _diasinjustificadas As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFechaInicioAusentismo As Date
                        Dim mFechaFinAusentismo As Date
                        Dim mFiltroAus As String
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicioAusentismo = mPERIODO.FechaCorteInicial
                            mFechaFinAusentismo = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicioAusentismo = mPERIODO.FechaInicial
                            mFechaFinAusentismo = mPERIODO.FechaFinal
                        End If
                        ''Para el caso de los ingresos de baja y alta del mismo periodo
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicioAusentismo And mTRABAJADOR.FechaUltimoMov <= mFechaFinAusentismo Then
                            mFechaInicioAusentismo = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' The filter selects rows by the cve146 worker key alone, with single
                        ' quotes doubled.
                        mFiltroAus = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                        _diasinjustificadas = gdtFALTAS.Select(mFiltroAus).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _diasinjustificadas > 6 Then
                            _diasinjustificadas = 6
                        End If
                        .Item("DIASF").Cap1 = _diasinjustificadas
                        .Item("DIASF").Total = _diasinjustificadas
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG days for the settlement. A captured value or a nonzero Cap1 is used as it is.
    ''' Otherwise it is the worker's DiasTrabajados less DVAC, capped at 15 for worker types other
    ''' than SA at month end when PagoConfianza is set, the period has at least 15 days and more
    ''' than 15 days were worked. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside Try so the handler can include the worker key in its message.
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza Then
                            ' A period of 16 days with 20 days worked and 4 vacation days gives 15
                            ' − 4 = 11; with 12 days worked it gives 12 − 4 = 8.
                            If mTRAB.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                'confianza
                                If mPERIODO.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = (mTRAB.DiasTrabajados) - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = (mTRAB.DiasTrabajados) - .Item("DVAC").Total
                        End If
                    End If
                    ' Vacation days above the days worked would make DVIG negative; the floor
                    ' keeps it at 0.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS to the number of absence rows of types F, I, O, P, R, S and PE between the
    ''' period's cut-off dates, and subtracts it from DVIG, floored at 0. DVIG must therefore
    ''' already be computed: a DVIG of 11 with 3 absences leaves 8.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim MesTemp1 As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString()) - 1
                Dim AñoTemp1 As Integer = CInt(mPERIODO.FechaCorteFinal.Year.ToString())
                If MesTemp1 <= 0 Then
                    MesTemp1 = 12
                    AñoTemp1 = AñoTemp1 - 1
                End If
                Dim FechaInicioDel As Date = CDate("23/" & MesTemp1.ToString() & "/" & AñoTemp1.ToString())
                Dim FechaFinDel As Date = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString() & "/" & mPERIODO.FechaCorteFinal.Year.ToString())


                Dim mTablaAus As DataTable = mTRAB.GetAusentismos
                Dim mFiltroAus As String
                Dim _diasausentismos As Integer
                If Not (mTablaAus Is Nothing) Then
                    'Definiendo el nuevo filtro para los días de ausentismos
                    mFiltroAus = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                 "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    _diasausentismos = mTablaAus.Select(mFiltroAus).Length
                End If
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = _diasausentismos
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay to a whole amount and books the difference as REDO inside deductions, so PERC
    ''' − DEDU matches TOTA. 1,234.56 becomes 1,235 with REDO −0.44, lowering DEDU by 0.44.
    ''' Math.Round rounds halves to even, so 1,234.50 becomes 1,234 with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim mTotal As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedondeo As Double = .Item("TOTA").Total - mTotal
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mTotal
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the work to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. The driver calls it after concepts
    ''' 32, 32A, 32B and 33 have been set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order on one shared concepts collection. Later steps
    ''' read totals written by earlier ones, so moving a call can change results. LiqPrestamos is
    ''' used only by fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        'Se arranca el cálculo de la parte do 

        Try
            'Se calcula la parte do (días del periodo)
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day counters come first, because p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_ read DVIG, DNOM, SEPD and DAUS. DVAC is rewritten by
            ' p_20A_VacacionesProporcion before p_45A reads it.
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
            ' SEPD is computed only for SEMANAL periods whose payroll type is not 6; otherwise it
            ' keeps its earlier value.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'Percepciones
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
            ' p_20A must run before p_21_PRIMA_VACACIONAL_FIN_, because it fills concept 21 and
            ' decides which branch the premium takes. It must also run before p_45A, which reads
            ' the DVAC it writes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'solo para la compañia q29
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
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Indemnity exemptions are worked out after concepts 32, 32A, 32B and 33. Of these,
            ' only 32A writes its own split, and it marks the whole amount taxed.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '''La secuencia de los conceptos del 40 al 48 van en ese orden
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B runs before 41C, which adds its amount into 40B's total.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is produced here, before the voucher concepts, and d_53 later reads the
            ' concept 45 computed just below.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            '''Fin de secuencia 40 a 48
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings, exempt-part and PGR1 subtotals are taken here, before the deductions block
            ' that opens with the tax calculation; PERC is computed again at the end.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Deducciones y prestamos
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax is calculated after the earnings subtotals and before the other deductions.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit runs only when the settlement has days in DVIG, as does
            ' d_66_SEGURO_VIVIENDA_FIN_ further down.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Provisiones
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Totales
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Final totals come after deductions and provisions, with PERC recomputed just before
            ' this call.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
