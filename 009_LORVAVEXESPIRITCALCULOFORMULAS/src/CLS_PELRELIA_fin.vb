' Computes a worker's settlement (finiquito) run. ProcesarCalculoFiniquito runs the day counters
' first, then the earning concepts, then the earning totals, then balances and deductions, then
' provisions and the final totals. Every step reads and writes the same concept items, keyed by
' code, in mCONCEPTOS. Almost every concept method first checks the item's Capturado flag and,
' when it is set, takes its amount from Cap1, Cap2 or Cap3 instead of computing it. Several
' earnings split their Total into Exento and Gravado against a cap built from gPARAMS02.UMA_Diario
' or SalarioMinimoDf, and add the taxed part to the PGR1 item. Later steps read items that earlier
' ones set (DVIG, DVAC, EX10, 20A's Cap1), so the call order carries data between methods, and
' each method here reports its own errors in a MessageBox so the sequence goes on.
Imports LORVAVEX.ESPIRIT.CONTROLES_COMUNES
Imports LORVAVEX.ESPIRIT.ADMINISTRADOR_REPORTES

''' <summary>
''' Every Function here returns no value. Results are written into the concept items of mCONCEPTOS
''' (Total, Cap1 to Cap3, Exento, Gravado), and callers read them back from that collection.
''' </summary>
Public Class CLS_PELRELIA_fin
    Inherits CLS_PELRELIA
    Dim OPERACION As String

#Region "Percepciones"

    ''' <summary>
    ''' Prices item 10 at SueldoDiario / 8 per unit of Cap1 at double rate and item 11 at triple
    ''' rate, and prices items 17 and 18 at SueldoDiario times 2 per unit of Cap1. Items 10, 17 and
    ''' 18 draw on one shared exemption cap, in that order, while 11 is fully taxed. Taxed parts are
    ''' added to PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                ' Clearing EX10 matters because items 17 and 18 below subtract it from the shared
                ' cap; a value left over from an earlier run would shrink their exemption.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Taken from item 10's Cap1 only: fewer than 9 gives 1, and 9 or more gives 2. It
                ' doubles the cap for item 10 and is reused unchanged for items 17 and 18.
                Dim mCOEF As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' An item 10 that is not captured is not priced and keeps the 0 set above.
                If .Item("10").Capturado = True Then
                    ' Cap1 alone is a unit count. With SueldoDiario 400 and Cap1 6, the rate is
                    ' 400 / 8 = 50, doubled to 100, so Total is 600. When Cap1 and Cap2 are both
                    ' nonzero, neither branch runs and Total stays at 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTRAB.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    ' Cap2 alone is taken as the amount itself.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap on the exempt part is the daily base (UMA_Diario when Exento_UMA is
                    ' set, else SalarioMinimoDf) times 5 times mCOEF. With a base of 200 and mCOEF
                    ' 1 the cap is 1000; with Cap1 of 10 it becomes 2000.
                    Dim mExento As Double = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mCOEF
                    ' A worker whose SueldoDiario is no more than SalarioMinimoDf has the whole
                    ' amount exempt, with no cap and nothing added to PGR1.
                    If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half of the total is exempt while that half fits the cap. With
                        ' Total 600 and cap 1000, 300 ≤ 1000, so EX10 and Exento are 300, Gravado
                        ' is 300 and PGR1 grows by 300.
                        If (.Item("10").Total / 2) <= mExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half the total exceeds the cap, only the cap is exempt. With
                            ' Total 3000 and cap 1000, EX10 is 1000 and the other 2000 goes to
                            ' PGR1.
                            .Item("EX10").Total = mExento
                            .Item("PGR1").Total += (.Item("10").Total - mExento)
                            .Item("10").Exento = mExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Item 11 has no Cap2 alternative. It is always fully taxed, so its whole
                    ' Total goes to PGR1.
                    .Item("11").Total = mTRAB.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Items 17 and 18 follow the same shape as item 10, but each builds its cap from
                ' its own Exento_UMA flag. Both still use the mCOEF taken from item 10.
                If .Item("17").Capturado = True Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRAB.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim mExento As Double = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mCOEF
                    If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Item 17 shares the cap with what item 10 already used. With cap 1000,
                        ' EX10 300 and Total 800: 400 + 300 = 700 ≤ 1000, so 400 is exempt. With
                        ' Total 1600: 800 + 300 > 1000, so only 1000 − 300 = 700 is exempt and 900
                        ' is taxed.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= mExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The remaining room is the cap minus EX10. The taxed part is Total
                            ' minus that room, and it is added to PGR1.
                            .Item("EX17").Total = mExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If


                If .Item("18").Capturado = True Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRAB.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim mExento As Double = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mCOEF
                    If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Item 18 gets what is left after both EX10 and EX17, so it has to be
                        ' computed after item 17. With cap 1000, EX10 300 and EX17 400, only 300
                        ' remains for item 18.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= mExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            ' Errors are only shown; items keep whatever values were assigned before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 19 as a day count times SueldoDiario times gPARAMS02.PrimaDominical, with one
    ''' daily base exempt per day counted. Cap2 is a day count taken as given, and Cap1 is a day
    ''' count subject to exclusion rules on worker type, department, post and rest day. The method
    ''' runs when either count is nonzero or the item is captured.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        ' Cap2 takes priority over Cap1 and skips every exclusion check below.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mExento As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt limit is the daily base times the day count. With Cap2 2,
                            ' SueldoDiario 400, PrimaDominical 0.25 and base 200, Total is 200 and
                            ' the limit is 400, so all of it is exempt. With SueldoDiario 1000,
                            ' Total 500 exceeds 400 and 100 goes to PGR1.
                            If .Item("19").Total > mExento * .Item("19").Cap2 Then
                                .Item("EX19").Total = mExento * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - mExento * .Item("19").Cap2)
                                .Item("19").Exento = mExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' As in the payroll, a code counts as listed only as a whole
                            ' comma-wrapped entry of the exclusion list.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' Each exclusion clears Capturado and leaves the method at once,
                                ' so Total, EX19 and PGR1 keep the values they already had.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A first or second rest day equal to the text DOMINGO after trimming
                            ' excludes the worker in the same way. The comparison is exact, so
                            ' other casing does not match.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same pricing and exempt split as the Cap2 branch, with Cap1 as the
                            ' day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mExento As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > mExento * .Item("19").Cap1 Then
                                .Item("EX19").Total = mExento * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - mExento * .Item("19").Cap1)
                                .Item("19").Exento = mExento * .Item("19").Cap1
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
        End Try
    End Function

    ''' <summary>
    ''' Computes item 20A. A captured item uses Cap1 days at SueldoDiario, or Cap2 as an amount.
    ''' Otherwise, days accrue from the last anniversary, or, for settlement key F09, come from a
    ''' factor table looked up by years of service. Afterwards the day count is copied to DVAC and,
    ''' unless item 21 already holds values of its own, into item 21's Cap1.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado = True Then
                        If .Item("20A").Cap1 <> 0 Then
                            ' When Cap1 is 0, Cap2 is the amount. The whole total is taxed and
                            ' added to PGR1.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Item 21 is cleared here so the block at the end can copy this
                            ' branch's days into it; only a nonzero Cap3 on item 21 stops that.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim mCapturadoAcumulado As Double = 0
                            Dim mUltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            ' When the leave date falls before the anniversary that
                            ' fnUltimoAniversario returns for the hire date, counting starts one
                            ' year earlier, from the preceding anniversary.
                            If mFINIQUITO.FechaBaja < mUltimoAniversario Then mUltimoAniversario = DateAdd(DateInterval.Year, -1, mUltimoAniversario)
                            ' Inclusive day count: an anniversary on 1 March and a leave date of
                            ' 31 March give 30 + 1 = 31 days.
                            Dim mDias = CInt(DateDiff(DateInterval.Day, mUltimoAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1
                            ' Entitlement accrues at PrestacionVacaciones / 365 per day. With
                            ' PrestacionVacaciones 12 and 146 days, mFactorTotal is 12 / 365 × 146
                            ' = 4.8 days, stored in Cap1. At SueldoDiario 400 the Total is 1920.
                            Dim mFactor As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            Dim mVac_Canceladas As Double = mCapturadoAcumulado
                            Dim mFactorTotal = mVac_Canceladas
                            mFactorTotal += mFactor * mDias
                            Dim mValor = mFactorTotal * mTRABAJADOR.SueldoDiario
                            Dim mDesc = .Item("20A").Total * mTRABAJADOR.PrestacionPrimaVacacional / 100

                            .Item("20A").Cap1 = mFactorTotal
                            .Item("20A").Total = mValor
                            .Item("PGR1").Total += mValor
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            ' Years of service for F09 are the inclusive days from hire to leave,
                            ' divided by 365. CInt rounds to the nearest whole number with halves
                            ' to even, so 584 days give 1.6 and become 2. The Truncate step leaves
                            ' an Integer unchanged, and anything below 1 becomes 1.
                            Dim mAniversarios As Integer = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1
                            mAniversarios = CInt(mAniversarios / 365)
                            mAniversarios = Convert.ToInt32(Decimal.Truncate(mAniversarios))
                            mAniversarios = IIf(mAniversarios <= 0, 1, mAniversarios)

                            Dim mFactor As Double = 0
                            ' Days come from the VACACIONES_DIF column of the first row returned
                            ' for the company, the literal keys SAE and SA, and the year count. A
                            ' DBNull value or no table leaves 0. Unlike the other branch, this one
                            ' adds nothing to PGR1.
                            Dim mDT As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniversarios)
                            If Not mDT Is Nothing Then
                                Dim mROW As DataRow = mDT.Rows(0)
                                mFactor = IIf(Not IsDBNull(mROW("VACACIONES_DIF")), mROW("VACACIONES_DIF"), 0) 'Vacaciones
                            End If

                            .Item("20A").Cap1 = mFactor
                            .Item("20A").Total = mFactor * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If

                    ' DVAC receives the day count from whichever branch ran, including the
                    ' captured one.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                    ' Item 21 gets 20A's days only when its Cap3 and Cap1 are both 0 and it is not
                    ' captured. Marking it captured makes p_21_PRIMA_VACACIONAL_FIN_, which
                    ' ProcesarCalculoFiniquito calls after this method, take its captured path
                    ' with these days.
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
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining balance in item 20B at SueldoDiario per day, fully taxed, without
    ''' touching PGR1. A captured item uses Cap1 as the balance. Otherwise, when the settlement's
    ''' PagaVac is SI, the balance and the PRESTACION and DURACION values come from the first row of
    ''' gdtVACACIONESSALDOS for the worker key.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mFINIQ As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
                Dim mROWS() As DataRow
                ' All three counts start at 0, so with no matching row, or with PagaVac other than
                ' SI, the item ends with Total 0.
                Dim mSaldos As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0

                If .Item("20B").Capturado = True Then
                    mSaldos = .Item("20B").Cap1
                Else
                    If mFINIQ.PagaVac = "SI" Then
                        mROWS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQ.ClaveTrabajador & "'")
                        If mROWS.Length > 0 Then
                            ' The Integer variables take the row values by implicit conversion, so
                            ' a fractional SALDO is rounded to a whole day before pricing.
                            mSaldos = mROWS(0)("SALDO")
                            mPrestacion = mROWS(0)("PRESTACION")
                            mDuracion = mROWS(0)("DURACION")

                            .Item("20B").Cap1 = mSaldos
                            .Item("20B").Cap2 = mPrestacion
                            .Item("20B").Cap3 = mDuracion
                        End If
                    End If
                End If

                ' These lines run on every path. On the captured path Cap1 is rewritten with
                ' itself, but Cap2 and Cap3 become 0. Example: a balance of 6 at SueldoDiario 400
                ' gives Total 2400, all of it Gravado.
                .Item("20B").Cap1 = mSaldos
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion
                .Item("20B").Total = mSaldos * mTRAB.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception

            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional helpers by item 21's Capturado flag, which
    ''' p_20A_VacacionesProporcion may have set when it copied its days into item 21.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mCANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado = True Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPER, mCONCEPTOS, mCANUAL)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONCEPTOS, mCANUAL)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 30 as one of three things: a captured amount, a share of PrestacionAguinaldo
    ''' for the days in the leave year, or, for key F09, a day count from the factor table. The
    ''' total is then split into exempt and taxed parts. The exempt ceiling is 30 daily bases, less
    ''' the exemption already accumulated this year in mANUALES.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                If .Item("30").Capturado = True Then
                    ' Captured values are amounts, not days: Cap1 wins, then Cap2, else 0.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The start is 1 January of the leave date's year. It moves to the hire date
                    ' when the worker joined after that day.
                    Dim mSegunAnualidad As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= mSegunAnualidad Then
                        mSegunAnualidad = mFINIQUITO.FechaIngreso
                    End If

                    Dim mFaltas As Integer = 0
                    Dim mDtAusent As DataTable = mTRAB.GetAusentismos()
                    If Not mDtAusent Is Nothing Then
                        ' Rows of types F, P, X and S dated from the start through the leave date
                        ' are counted, each row as one day off the span. The dates go into the
                        ' DataTable filter as MM/dd/yyyy inside # marks.
                        Dim mFilter As String = "(fecha_ausentismo>=#" & Format(mSegunAnualidad, "MM/dd/yyyy") & "#)" & _
                                                   " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                                   " AND (tipo_ausentismo IN ('F','P','X','S'))"

                        mFaltas = mDtAusent.Select(mFilter).Length
                    End If


                    ' The inclusive span minus absences. From 1 January to 31 March in a non-leap
                    ' year is 89 + 1 = 90 days, and 2 absences leave 88. With PrestacionAguinaldo
                    ' 15, Cap1 is 15 / 365 × 88 ≈ 3.616 days, and at SueldoDiario 400 the Total ≈
                    ' 1446.58.
                    Dim mDias = CInt(DateDiff(DateInterval.Day, mSegunAnualidad, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1 - mFaltas
                    Dim mFactor As Double = mTRAB.PrestacionAguinaldo / 365
                    Dim mTotalDias As Integer = mDias
                    Dim mImporte As Double = mFactor * mTotalDias * mTRAB.SueldoDiario
                    .Item("30").Cap1 = mFactor * mTotalDias
                    .Item("30").Total = mImporte
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then


                    ' Same year count as the F09 branch of p_20A_VacacionesProporcion: inclusive
                    ' days / 365, rounded to the nearest whole number, with a minimum of 1.
                    Dim mAniversarios As Integer = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1
                    mAniversarios = CInt(mAniversarios / 365)
                    mAniversarios = Convert.ToInt32(Decimal.Truncate(mAniversarios))
                    mAniversarios = IIf(mAniversarios <= 0, 1, mAniversarios)


                    Dim mTOTAL_DIAS As Integer = 0
                    Dim mDT As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniversarios)
                    If Not mDT Is Nothing Then
                        Dim mROW As DataRow = mDT.Rows(0)
                        ' AGUINALDO_DIF from the first row is a day count. Assigning it to an
                        ' Integer rounds a fractional value, and a DBNull value or no table leaves
                        ' 0.
                        mTOTAL_DIAS = IIf(Not IsDBNull(mROW("AGUINALDO_DIF")), mROW("AGUINALDO_DIF"), 0) 'Aguinaldo
                    End If

                    .Item("30").Cap1 = mTOTAL_DIAS
                    .Item("30").Total = mTOTAL_DIAS * mTRAB.SueldoDiario
                End If

                ' The annual exempt ceiling is 30 daily bases. With a base of 100 the ceiling is
                ' 3000. After 1000 already exempt in EX30 this year, 2000 remains, and any
                ' negative remainder is floored to 0.
                Dim mExento As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                mExento -= mANUALES.Item("EX30").AcumuladoAnual
                mExento = IIf(mExento < 0, 0, mExento)

                ' Three cases. A total above the remaining ceiling exempts only the ceiling; a
                ' total below it is wholly exempt; a zero ceiling exempts nothing. A total exactly
                ' equal to a positive ceiling matches none of them, so EX30, Exento and Gravado
                ' keep their previous values.
                If .Item("30").Total > mExento And mExento > 0 Then
                    .Item("EX30").Total = mExento
                    .Item("30").Exento = mExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < mExento And mExento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mExento = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes item 32 for any key other than F05 as follows. A captured item uses Cap1 days at
    ''' SueldoDiario, or Cap2 or Cap3 as amounts. Otherwise, the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias sets Cap1 in days and sets Total.
    ''' Key F05 ignores Capturado and prices the same sources at the item's Cap3 instead of
    ''' SueldoDiario. No exemption is set here.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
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
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' An amount given directly is turned back into days for Cap1: 36000 at
                        ' SueldoDiario 400 is 90 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each, so 3 months give Cap1 90 and, at
                        ' SueldoDiario 400, Total 36000. When all four sources are 0, nothing is
                        ' assigned and Cap1 and Total keep their earlier values.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' In every F05 branch Cap3 serves as the daily rate, and the amount branch
                        ' divides by it.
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
    ''' Computes item 32A from a years coefficient. A captured item supplies the coefficient in Cap1
    ''' and the amount in Cap2. Otherwise the coefficient is AntiguedadDias / 365, raised to the
    ''' next whole year when its fraction is 0.49 or more. The amount is recomputed only for key F03
    ''' or a worker Antiguedad of 15 or more, and the whole Total is taxed.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim mFactorUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mCoef As Double

            If mCONCEPTOS.Item("32A").Capturado = True Then
                mCoef = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mCoef = mFINIQUITO.AntiguedadDias
                mCoef = mCoef / 365
                ' 2010 days give 5.507, fraction 0.507, so the coefficient becomes 6. 2000 days
                ' give 5.479, fraction 0.479, so it stays 5.479, fraction included.
                If (mCoef - Decimal.Truncate(mCoef)) >= 0.49 Then
                    mCoef = Decimal.Add(Decimal.Truncate(mCoef), 1)
                Else
                    mCoef = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' When both conditions hold, the same values are written twice. Cap1 becomes
            ' coefficient × Antiguedad × 365, and Total is Cap1 times SueldoDiario; with
            ' coefficient 6 and Antiguedad 15, Cap1 is 32850. When neither holds, a captured Cap2
            ' amount stands and an uncaptured item keeps its earlier Total.
            If mCoef > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mCoef * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mCoef * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total; an uncaptured item is left as it is.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then .Item("32B").Total = .Item("32B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 33 in days of pay, with the daily rate capped at twice the daily base
    ''' (UMA_Diario when AplicaUma is SI, else SalarioMinimoDf). Captured Cap1 days or a Cap2 amount
    ''' are used as given. Otherwise the amount is computed for key F03 or a worker Antiguedad of 15
    ''' or more, and other cases leave the item unchanged. Its exempt part is handled later, by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a base of 200 the rate ceiling is 400, so a worker on 500 a day is paid
                    ' 400 per captured day and one on 350 is paid 350.
                    If mTRABAJADOR.SueldoDiario > (mExento * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mExento * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else


                Dim mNumAños As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mNumAños = mFINIQUITO.Antiguedad
                    ' Years are raised from a fraction of 0.49 and truncated below it: 7.6 becomes
                    ' 8, and 7.3 becomes 7.
                    If (mNumAños - Decimal.Truncate(mNumAños)) >= 0.49 Then
                        mNumAños = Decimal.Add(Decimal.Truncate(mNumAños), 1)
                    Else
                        mNumAños = Decimal.Truncate(mNumAños)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mExento * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total is rate × PrimaAntiguedad × years. With rate 400, PrimaAntiguedad
                        ' 12 and 8 years, it is 38400. Cap1 keeps PrimaAntiguedad, not the total
                        ' days.
                        mCONCEPTOS.Item("33").Total = (mExento * 2) * mFINIQUITO.PrimaAntiguedad * mNumAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mNumAños
                    End If
                End If

                ' The 15-year test reads the worker's Antiguedad, while the years paid come from
                ' the settlement's Antiguedad. When F03 also applies, this block writes the same
                ' result again.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mNumAños = mFINIQUITO.Antiguedad
                    If (mNumAños - Decimal.Truncate(mNumAños)) >= 0.49 Then
                        mNumAños = Decimal.Add(Decimal.Truncate(mNumAños), 1)
                    Else
                        mNumAños = Decimal.Truncate(mNumAños)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mExento * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mExento * 2) * mFINIQUITO.PrimaAntiguedad * mNumAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mNumAños
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 sets the total. On every call the item's Total, whatever it holds, is fully
    ''' taxed and added to PGR1. p_41C_PREMIO_ASISTENCIA_CC_FIN_ writes into 40B later in
    ''' ProcesarCalculoFiniquito, after this addition has already been made.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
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
    ''' A captured Cap2, or Cap1 when Cap2 is 0, becomes the total and is copied to 53E. The total
    ''' is fully taxed and added to PGR1 even when the item is not captured, so any value already in
    ''' 41A is counted.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' A captured Cap1 is a day count priced at SueldoDiario, and the amount is also written to 40B
    ''' as fully taxed. 41C's own Total is added to PGR1 on every call.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRAB.SueldoDiario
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
    ''' Computes item 44, fully exempt. A captured item uses the first nonzero of Cap1, Cap2 and
    ''' Cap3. Otherwise the total is the saldo 54 balance plus this run's item 42 Total. EX44 is
    ''' assigned here, and p_44A_LiquidacionFondoAhorroEmpresa then adds to it, so this method must
    ''' run first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                    ' Without a 54 balance, Total and Exento are not reset, so item 42 is added on
                    ' top of whatever they held.
                    If Not mSALDOS.Item("54") Is Nothing Then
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
    ''' Same steps as p_44_LiquidacionFondoAhorroTrabajador, using the 54A balance, except that EX44
    ''' is increased instead of replaced. With EX44 at 500 and 700 exempt here, EX44 becomes 1200.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                    If Not mSALDOS.Item("54A") Is Nothing Then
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
    ''' Prices item 45 as SueldoDiario times days times a rate, exempt up to one daily base per day.
    ''' Item 49 mirrors 45's total and carries the exempt and taxed split, with EX49 holding the
    ''' exempt part.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)

                Dim mDiasVac As Integer = 0
                Dim mDiasTra As Integer = 0
                ' DNOM wins when it is nonzero, and DVIG is used only when DNOM is 0; with both at
                ' 0 the count starts at 0. SEPD and DPEND days are then added.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    mDiasTra = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    mDiasTra = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    mDiasTra = .Item("DNOM").Total
                End If

                mDiasTra = CInt(mDiasTra + .Item("SEPD").Total + .Item("DPEND").Total)

                ' Thirty daily bases divided by 30 and multiplied by the days is one base per day:
                ' a base of 100 and 15 days give 1500.
                Dim mExento As Double = CDbl(IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mExento = mExento / 30 * mDiasTra
                Dim mValesDes As Double = 0
                .Item("45").Total = mValesDes

                If .Item("45").Capturado = True Then
                    ' A captured Cap1 is the amount itself and is treated as fully exempt, with no
                    ' limit.
                    mValesDes = .Item("45").Cap1
                    .Item("45").Total = mValesDes
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mValesDes
                    .Item("49").Exento = mValesDes
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim mPorcValeDesp As Double
                    ' Worker types whose trimmed code starts with S use ValesDespensaSp; all
                    ' others use ValesDespensaCp.
                    If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcValeDesp = gPARAMS02.ValesDespensaSp
                    Else
                        mPorcValeDesp = gPARAMS02.ValesDespensaCp
                    End If
                    mValesDes = (mTRAB.SueldoDiario * mDiasTra * mPorcValeDesp)
                    .Item("45").Total = mValesDes
                    ' mGravado holds the exempt part, the smaller of total and limit. Example:
                    ' SueldoDiario 400, 15 days and rate 0.1 give 600; with a 1500 limit all 600
                    ' is exempt and Gravado is 0.
                    Dim mGravado As Double = IIf(.Item("45").Total <= mExento, .Item("45").Total, mExento)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mGravado
                    .Item("49").Exento = mGravado
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 45A, fully taxed and added to PGR1. A captured Cap2 is the amount. Otherwise
    ''' Cap1 is a 30-day amount prorated by the days counted here and capped at 30 daily bases,
    ''' rounded to a whole number. An uncaptured item ends with Total 0.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0
                mTRAB.LoadKardexBasico()

                Dim mDiasMes As Double = Date.DaysInMonth(DateAndTime.Year(mPER.FechaInicial), DateAndTime.Month(mPER.FechaInicial))
                ' Days counted are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, all read from items
                ' that earlier steps filled.
                Dim mDiasTra As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasTra -= .Item("DAUS").Total
                mDiasTra += .Item("DIASO").Total

                Dim mANUdiasTra As Double = mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("DVAC").AcumuladoMensual + mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual
                mANUdiasTra -= mANUAL.Item("DAUS").AcumuladoMensual
                mANUdiasTra += mANUAL.Item("DIASO").AcumuladoMensual

                Dim mLimite As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mLimite = System.Math.Round(mLimite, 0)


                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 3000 over 15 days gives 1500, which stands under a 3000 limit. 35
                        ' days would give 3500, cut to 3000.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * (mDiasTra)
                        If .Item("45A").Total > mLimite Then .Item("45A").Total = mLimite
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item uses the first nonzero of Cap1, Cap2 and Cap3, else 0. When not captured,
    ''' and mSALDOS has a 49Y entry, Total takes the Saldo of entry 64; without it, the item is left
    ''' unchanged.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Y")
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
                ElseIf Not mSALDOS.Item("49Y") Is Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured item is set, from the first nonzero of Cap1, Cap2 and Cap3; otherwise the
    ''' item is left unchanged.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Z")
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Deducciones"
    ''' <summary>
    ''' Overridable, so a derived class can replace it. This version passes every argument,
    ''' including the settlement's AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured Cap1, or else item 45's Total floored at 0, so it has to follow
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' When not captured and a 54 balance exists, the total is the 54 and 54A balances plus twice
    ''' item 42's Total, minus what 54B has accumulated this year: 5000 + 5000 + 2 × 200 − 1000 =
    ''' 9400. The 54A balance is read without its own Nothing check, so it must exist whenever 54
    ''' does.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim mANUFA As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                ElseIf Not mSALDOS.Item("54") Is Nothing Then
                    .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - mANUFA
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 58 from Cap1 when captured. Otherwise, only when DVIG is nonzero, it is set by
    ''' company, branch and category rules; in every other case it stays at the 0 set below.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mExento As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' VB evaluates And before Or, so this reads as (category S, a nonzero
                        ' CuotaSindicalMonto and a company outside the listed keys) or (company
                        ' 005 with a branch other than 005). The second half applies whatever the
                        ' category.
                        If mTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And mTRAB.ClaveCompania.Trim <> "001" And mTRAB.ClaveCompania.Trim <> "002" And mTRAB.ClaveCompania.Trim <> "003" And mTRAB.ClaveCompania.Trim <> "004" And mTRAB.ClaveCompania.Trim <> "006" And mTRAB.ClaveCompania.Trim <> "012" And mTRAB.ClaveCompania.Trim <> "009" Or mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim <> "005" Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRAB.CategoriaFactor.Trim = "S" Then
                            ' For company 003 the amount is 3% of SueldoDiario per DNOM day: 400 ×
                            ' 0.03 × 15 = 180. For company 009 with DNOM days, it is twice
                            ' CuotaSindicalMonto less 58A's monthly accumulation.
                            If mTRAB.ClaveCompania.Trim = "003" Then .Item("58").Total = mTRAB.SueldoDiario * 0.03 * .Item("DNOM").Total
                            If mTRAB.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUAL.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies 009 and 012, category S and at least one DNOM day, the total is a captured
    ''' Cap1, or else the amount that brings the monthly accumulation up to 69. With 40 already
    ''' taken it deducts 29, and at 69 or more it leaves Total as it was.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then
                    If mTRAB.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mANUAL.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUAL.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the 58A item, with a monthly target of 5: at 2 accumulated it deducts 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then
                    If mTRAB.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUAL.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUAL.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only against a nonzero item 56; otherwise the total is 0. A captured item uses the
    ''' first nonzero of Cap1, Cap2 and Cap3, else 0. When not captured, the total is
    ''' PolizaSeguroInfonavit less 66's AcumuladoBimestral, floored at 0: a policy of 15 with 10
    ''' taken gives 5.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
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
                        If mANUAL.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUAL.Item("66").AcumuladoBimestral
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
    ''' A captured Cap1 sets the total; otherwise the item is left unchanged.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("99").Capturado = True Then .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Contadores"
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mFechaIni As Date
            Dim mFechaFin As Date
            Dim mDT As DataTable
            Dim mFilter As String
            Dim mDiasincap As Integer = 0

            If mCON.Item("DINCAP").Capturado = True Then
                mCON.Item("DINCAP").Total = mCON.Item("DINCAP").Cap1
            Else

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaIni = mPER.FechaCorteInicial
                    mFechaFin = mPER.FechaCorteFinal
                Else
                    mFechaIni = mPER.FechaInicial
                    mFechaFin = mPER.FechaFinal
                End If

                ' A last movement date inside the window moves the window's start: window 1 to 15
                ' March with FechaUltimoMov 10 March counts only 10 to 15 March.
                If mTRAB.FechaUltimoMov >= mFechaIni And mTRAB.FechaUltimoMov <= mFechaFin Then
                    mFechaIni = mTRAB.FechaUltimoMov
                End If

                mDT = mTRAB.GetAusentismos()

                If Not mDT Is Nothing Then
                    mFilter = "(fecha_ausentismo>=#" & Format(mFechaIni, "MM/dd/yyyy") & "#)" & _
                                " AND (fecha_ausentismo<=#" & Format(mFechaFin, "MM/dd/yyyy") & "#)" & _
                                " AND (tipo_ausentismo IN ('I'))"
                    mDiasincap = mDT.Select(mFilter).Length
                End If
                mCON.Item("DINCAP").Total = mDiasincap
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item takes Cap1. Otherwise it runs only when PagoVigencia is NO, counting rows of
    ''' gdtFALTAS whose cve146 equals the worker key; the date window chosen first does not enter
    ''' that filter. With PagoVigencia other than NO and no capture, the item is left unchanged.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDiasFaltas As Integer = 0

            If mCON.Item("DIASF").Capturado = True Then
                mCON.Item("DIASF").Total = mCON.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFilter As String
                Dim mFechaIni As Date
                Dim mFechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaIni = mPER.FechaCorteInicial
                    mFechaFin = mPER.FechaCorteFinal
                Else
                    mFechaIni = mPER.FechaInicial
                    mFechaFin = mPER.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= mFechaIni And mTRAB.FechaUltimoMov <= mFechaFin Then
                    mFechaIni = mTRAB.FechaUltimoMov
                End If
                mFilter = "(cve146='" & mTRAB.Clave.Trim & "')"
                mDiasFaltas = gdtFALTAS.Select(mFilter).Length

                ' Payroll type 1 caps the count at 6, and both Cap1 and Total receive the result.
                If mTRAB.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then mDiasFaltas = 6
                mCON.Item("DIASF").Cap1 = mDiasFaltas
                mCON.Item("DIASF").Total = mDiasFaltas
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 or a captured item wins. Otherwise DVIG is DiasTrabajados less DVAC. With
    ''' PagoConfianza on, for workers other than type SA in a month-end period, it is capped at 15 −
    ''' DVAC when period Dias is at least 15 and DiasTrabajados exceeds 15. The final line floors
    ''' every path at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside Try so the Catch can put the worker key in its message.
        Dim mTra As CLS_TRABAJADORc
        Try

            mTra = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON.Item("DVIG").Cap1 <> 0 Or mCON.Item("DVIG").Capturado = True Then
                mCON.Item("DVIG").Total = mCON.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If mTra.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin = True Then
                        'Calculo en Confianza
                        If mPER.Dias >= 15 And mTra.DiasTrabajados > 15 Then
                            mCON.Item("DVIG").Total = 15 - mCON.Item("DVAC").Total
                        Else
                            mCON.Item("DVIG").Total = mTra.DiasTrabajados - mCON.Item("DVAC").Total
                        End If
                    Else
                        'Calculo Confianza para Sindicalizados
                        mCON.Item("DVIG").Total = mTra.DiasTrabajados - mCON.Item("DVAC").Total
                    End If
                Else
                    mCON.Item("DVIG").Total = mTra.DiasTrabajados - mCON.Item("DVAC").Total
                End If
            End If
            If mCON.Item("DVIG").Total < 0 Then mCON.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of types F, I, O, P, R, S and PE between the period's cut-off dates, one per
    ''' day, and stores the count in DAUS. It also subtracts the count from DVIG, floored at 0, so
    ''' DVIG must be set before this runs.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            ' January gives month 0, which rolls back to December of the previous year for the
            ' 23rd-to-22nd date pair below.
            Dim mMes As Integer = CInt(mPER.FechaCorteFinal.Month.ToString) - 1
            Dim mAño As Integer = mPER.FechaCorteFinal.Year.ToString
            If mMes <= 0 Then
                mMes = 12
                mAño -= 1
            End If
            Dim mFechaPagoIni = CDate("23/" & mMes & "/" & mAño)
            Dim mFechaPagoFin = CDate("22/" & mPER.FechaCorteFinal.Month.ToString & "/" & mPER.FechaCorteFinal.Year.ToString)
            ' An Integer starts at 0, so with no absence table DAUS becomes 0 and DVIG is
            ' unchanged.
            Dim mDiasAusent As Integer
            Dim mFilter As String

            Dim mConsulta As DataTable = mTRAB.GetAusentismos()
            If Not mConsulta Is Nothing Then
                mFilter = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                             " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDiasAusent = mConsulta.Select(mFilter).Length
            End If

            mCON.Item("DAUS").Total = 0
            mCON.Item("DAUS").Total = mDiasAusent
            With mCON.Item("DVIG")
                .Total -= mCON.Item("DAUS").Total
                If mCON.Item("DVIG").Total < 0 Then mCON.Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net to whole units and books the difference in REDO, which is added to DEDU so
    ''' PERC − DEDU equals the rounded TOTA. PERC 10000.40 and DEDU 2500.00 give TOTA 7500 and REDO
    ''' 0.40. Math.Round sends halves to even: 7500.50 becomes 7500 with REDO 0.50, while 7501.50
    ''' becomes 7502 with REDO −0.50, which lowers DEDU.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotal As Double
            Dim mTemp As Double
            Dim mRedondeo As Double
            With mCONCEPTOS
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                mTemp = .Item("TOTA").Total
                mRedondeo = System.Math.Round(mTemp, 0)
                mRedondeo = .Item("TOTA").Total - mRedondeo
                mRedondeo = System.Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = System.Math.Round(mTemp, 0)
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the settlement in a fixed order: day counters, then earnings, then earning totals, then
    ''' balances and deductions starting with d_51_ISPT_ProyectaSUBSMen_FIN, then provisions and
    ''' final totals. The order carries data: earnings read the day items,
    ''' p_20A_VacacionesProporcion feeds p_21_PRIMA_VACACIONAL_FIN_, and the earnings that add to
    ''' PGR1 run before c_PGR1_PERCEPCION_GRAVADA_. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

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

            ' The seventh-day counter runs only for SEMANAL periods whose TipoNomina is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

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

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs right after items 32, 32A, 32B and 33 are priced, since those amounts are what
            ' it finds in mCONCEPTOS.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_PERC_PERCEPCIONES_ runs here, before deductions, and again near the end, after the
            ' provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROCESOS DE SALDOS Y DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag comes from the settlement record, not from the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_56_CreditoInfonavit is skipped when DVIG is 0, and so is d_66_SEGURO_VIVIENDA_FIN_
            ' further down.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Else
                'No se pueden aplicar Seg. Viv Ni Prestamos Infonavit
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
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
