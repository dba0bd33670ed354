''' <summary>
''' Computes one worker's settlement pay by reading and writing entries of a concept collection
''' keyed by short codes. Each entry carries captured inputs (Capturado, Cap1 to Cap3) and results
''' (Total, Exento, Gravado). ProcesarCalculoFiniquito runs everything in a fixed order: day
''' counters, then earnings, running totals, deductions and tax, and finally the totals again.
''' Several earning methods add their non-exempt part to the shared PGR1 entry, which the tax
''' projection reads later, so they must run before the tax steps. Most methods catch their own
''' errors, show them in a message box and return, and only ProcesarCalculoFiniquito rethrows.
''' </summary>
Public Class CLS_ROYAL_fin
    Inherits CLS_ROYAL
    ''' <summary>
    ''' Does no work of its own; Visual Basic calls the parameterless CLS_ROYAL constructor
    ''' implicitly before this body runs.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Salary for the settlement. When captured, Cap1 is a day count that also overwrites the DVIG
    ''' day total and is paid at SueldoDiario. Otherwise Cap2 is taken as a ready amount, and with
    ''' both zero the pay is zero. Example: SueldoDiario 300 with Cap1 15 sets DVIG to 15 and the
    ''' total to 4500.
    ''' </summary>
    Public Function p_01_SUELDO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("01").Capturado = True Then
                    If .Item("01").Cap1 <> 0 Then
                        ' Writing DVIG here means later steps that read DVIG, such as the vouchers
                        ' and the tax projection, use the captured day count.
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    ' Without a capture the day count is read from DVIG and mirrored into Cap1, so
                    ' the entry shows the days paid.
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                End If
                ' Salary has no exempt share, so the whole total is taxable and the full amount
                ' joins the PGR1 running sum.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overtime and related items. Concept 10 prices Cap1 at SueldoDiario / 8 × 2 and 11 at
    ''' SueldoDiario / 8 × 3; 17 and 18 price Cap1 at two daily wages, and all three share one
    ''' exemption cap. For 10, 17 and 18 a lone Cap1 is a quantity to price and a lone Cap2 is a
    ''' ready amount. Unless the worker earns at most SalarioMinimoDf, only half of each amount can
    ''' be exempt, within the cap, and the part left taxable is added to PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)



        Try
            Dim mTotalExento As Double
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADOR = mTRABAJADOR

            mCONCEPTOSc = mCONCEPTOS
            With mCONCEPTOSc
                ' Totals of 10 and 11 and the EX10 and EX17 accumulators start at zero, so a rerun
                ' does not stack on old values and the caps for 17 and 18 see only this run's
                ' exemptions. Items 17 and 18 and EX18 are not reset, so when neither
                ' single-capture case holds for them, their earlier Total is kept.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                .Item("EX17").Total = 0
                ' mHORAS is 1 when Cap1 of item 10 is below 9 and 2 otherwise, and it scales the
                ' cap of 10, 17 and 18 alike. Example: Cap1 6 gives 1, and Cap1 9 gives 2.
                Dim mHORAS As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado = True Then
                    '03-06-2023
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Example: SueldoDiario 400 and Cap1 6 give 400 / 8 × 2 × 6 = 600.
                        .Item("10").Total = mTRABAJADORc.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    '03-06-2023
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap is the daily UMA or SalarioMinimoDf, as Exento_UMA picks, times 5
                    ' times mHORAS. Example: a base of 200 with mHORAS 1 gives 1000.
                    mTotalExento = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mHORAS

                    ' At or below SalarioMinimoDf the whole amount is exempt and nothing is added
                    ' to PGR1.
                    If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt while it fits the cap. Example: a
                        ' total of 600 with a cap of 1000 gives 300 exempt and 300 added to PGR1;
                        ' a total of 2400 would give 1000 exempt and 1400 added.
                        If .Item("10").Total / 2 <= mTotalExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mTotalExento
                            .Item("PGR1").Total += .Item("10").Total - mTotalExento
                            .Item("10").Exento = mTotalExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Item 11 always has no exempt share. Example: SueldoDiario 400 and Cap1 2
                    ' give 400 / 8 × 3 × 2 = 300, all added to PGR1.
                    .Item("11").Total = mTRABAJADORc.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado = True Then
                    '03-06-2023
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Example: SueldoDiario 400 and Cap1 1 give 800.
                        .Item("17").Total = mTRABAJADORc.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    '03-06-2023
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The cap is recomputed with item 17's own Exento_UMA, but mHORAS still comes
                    ' from item 10.
                    mTotalExento = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mHORAS

                    If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Item 17 shares the cap with what item 10 already exempted. Example: cap
                        ' 1000, EX10 300 and total 1600: half is 800, and 800 + 300 exceeds 1000,
                        ' so 700 is exempt and 900 joins PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mTotalExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mTotalExento - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mTotalExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    '03-06-2023
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADORc.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    '03-06-2023
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ' Item 18 follows the rule of 17, but the room left in the cap is reduced by
                    ' both EX10 and EX17.
                    mTotalExento = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mHORAS
                    If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Example: cap 1000, EX10 300, EX17 700 and total 400 leave no room, so
                        ' EX18 and the exempt part are 0 and all 400 joins PGR1.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mTotalExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mTotalExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mTotalExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Floors the EX18 accumulator at zero when EX10 and EX17 already exceed
                        ' this item's cap; the item's own Exento was set before this check.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium. The number of Sundays comes from Cap2 when set, otherwise from Cap1, and
    ''' each is priced at SueldoDiario times the PrimaDominical parameter. The exemption is one
    ''' daily base amount, UMA or SalarioMinimoDf, per Sunday, and only the excess joins PGR1. Only
    ''' the Cap1 path checks the exclusion lists and rest days, so a non-zero Cap2 is always paid.
    ''' </summary>
    Public Overrides Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCTE_EXENTO As Double
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

        Try
            mCONCEPTOSc = mCONCEPTOS
            With mCONCEPTOSc
                ' The block runs when either count is present even if Capturado is false; with
                ' both counts zero and Capturado set, nothing is changed.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give 250; with
                        ' a base of 200 the cap is 2 × 200 = 400, so all 250 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                        mCTE_EXENTO = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Above the cap, the exempt part is the cap and the excess is added to
                        ' PGR1. Example: a total of 1000 with a cap of 400 adds 600.
                        If .Item("19").Total > mCTE_EXENTO * .Item("19").Cap2 Then
                            .Item("EX19").Total = mCTE_EXENTO * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mCTE_EXENTO * .Item("19").Cap2)
                            .Item("19").Exento = mCTE_EXENTO * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' As in the payroll, a code matches only as a whole comma-wrapped entry
                        ' of the list. Excluded workers have Capturado cleared and get no total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADORc.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADORc.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADORc.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose rest day is DOMINGO in either rest field gets no premium;
                        ' Exit Function leaves Total, Exento and EX19 as they were.
                        If mTRABAJADORc.Descanso1.Trim = "DOMINGO" Or mTRABAJADORc.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                        mCTE_EXENTO = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > mCTE_EXENTO * .Item("19").Cap1 Then
                            .Item("EX19").Total = mCTE_EXENTO * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (mCTE_EXENTO * .Item("19").Cap1)
                            .Item("19").Exento = mCTE_EXENTO * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation pay. When captured, Cap1 is a ready amount and Cap2 a day count priced
    ''' at SueldoDiario. Otherwise the days since the last anniversary are turned into vacation days
    ''' and paid. In both cases the pay is fully taxable and added to PGR1, and the method returns
    ''' Nothing.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

        mTRABAJADORc = mTRABAJADOR
        mCONCEPTOSc = mCONCEPTOS
        Try

            If mCONCEPTOSc.Item("20A").Capturado = True Then
                If mCONCEPTOSc.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("20A").Total = mCONCEPTOSc.Item("20A").Cap1
                ElseIf mCONCEPTOSc.Item("20A").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("20A").Total = mCONCEPTOSc.Item("20A").Cap2 * mTRABAJADORc.SueldoDiario
                Else
                    mCONCEPTOSc.Item("20A").Total = 0
                End If

                mCONCEPTOSc.Item("PGR1").Total += mCONCEPTOSc.Item("20A").Total
                mCONCEPTOSc.Item("20A").Exento = 0
                mCONCEPTOSc.Item("20A").Gravado = mCONCEPTOSc.Item("20A").Total - mCONCEPTOSc.Item("20A").Exento

            Else
                Dim mVacaciones As Double
                Dim mVacacionesMonto As Double
                Dim mVacacionesDias As Integer
                Dim FechaInicialVacaciones As Date = CDate("01/01/" & Now.Year.ToString)
                If mFINIQUITO.FechaIngreso >= FechaInicialVacaciones Then FechaInicialVacaciones = mFINIQUITO.FechaIngreso
                ' fnUltimoAniversario works from the current date, not from the leaving date; when
                ' the worker's leaving date falls before that anniversary, the start steps back
                ' one year.
                Dim FechaUltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso) 'fecha del último ANIVERSARIO
                If mTRABAJADORc.FechaBaja < FechaUltimoAniversario Then FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                'calcular los dias del último ANIVERSARIO
                mVacacionesDias = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1
                'Calculo VACACIONES PROPORCIONAL
                mVacaciones = (mTRABAJADORc.PrestacionVacaciones / 365) * mVacacionesDias
                ' The day count includes both ends. Example: an anniversary 72 days before the
                ' leaving date gives 73 days; with PrestacionVacaciones 12 that is 12 / 365 × 73 =
                ' 2.4 days, and SueldoDiario 300 gives 720.
                mVacacionesMonto = mVacaciones * mTRABAJADORc.SueldoDiario
                Dim mCAP1 = mCONCEPTOSc.Item("20A").Total
                Dim mPrima As Double = mTRABAJADORc.PrestacionPrimaVacacional / 100

                ' Deposito de Vacaciones
                mCONCEPTOSc.Item("20A").Cap1 = mVacaciones
                ' Cap1 receives the fractional vacation days while Total holds the money;
                ' Capturado stays false, so a rerun takes this branch again.
                mCONCEPTOSc.Item("20A").Total = mVacacionesMonto
                mCONCEPTOSc.Item("PGR1").Total += mVacacionesMonto
                mCONCEPTOSc.Item("20A").Exento = 0
                mCONCEPTOSc.Item("20A").Gravado = mCONCEPTOSc.Item("20A").Total - mCONCEPTOSc.Item("20A").Exento



            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Pays vacation balance days only when captured: Cap1 days times SueldoDiario, fully taxable
    ''' and added to PGR1, with Cap2 and Cap3 ignored. ProcesarCalculoFiniquito runs it right after
    ''' p_20B_LiqSaldoVacaciones, so for a captured entry the Total set there is recomputed here by
    ''' the same formula, and only this step adds it to PGR1.
    ''' </summary>
    Public Function p_20B_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

        mTRABAJADORc = mTRABAJADOR
        mCONCEPTOSc = mCONCEPTOS
        Try

            If mCONCEPTOSc.Item("20B").Capturado = True Then
                If mCONCEPTOSc.Item("20B").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("20B").Total = mCONCEPTOSc.Item("20B").Cap1 * mTRABAJADORc.SueldoDiario
                Else
                    mCONCEPTOSc.Item("20B").Total = 0
                End If

                mCONCEPTOSc.Item("PGR1").Total += mCONCEPTOSc.Item("20B").Total
                mCONCEPTOSc.Item("20B").Exento = 0
                mCONCEPTOSc.Item("20B").Gravado = mCONCEPTOSc.Item("20B").Total - mCONCEPTOSc.Item("20B").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20B_VACACIONES_  : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Settles the remaining vacation balance as entry 20B. A captured Cap1 is the balance.
    ''' Otherwise, when the settlement's PagaVac is "SI", the first row for the worker in
    ''' gdtVACACIONESSALDOS supplies the balance, entitlement and duration. The three values are
    ''' written to Cap1 to Cap3 in every case, so a captured entry ends with Cap2 and Cap3 at zero.
    ''' Total is the balance times SueldoDiario, all taxable, and PGR1 is not touched.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mFINIQUITOc As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO
            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mFINIQUITOc = mFINIQUITO

            Dim dr() As DataRow
            ' These are Integer, so a fractional Cap1 or table value is rounded to a whole number
            ' on assignment; each stays 0 when no source applies, which gives a Total of 0.
            Dim mSaldoVacaciones As Integer = 0
            Dim mPresVacaciones As Integer = 0
            Dim mDurVacaciones As Integer = 0
            If mCONCEPTOSc.Item("20B").Capturado = True Then
                mSaldoVacaciones = mCONCEPTOSc.Item("20B").Cap1
            Else
                If mFINIQUITOc.PagaVac = "SI" Then
                    ' The DataTable.Select filter quotes ClaveTrabajador into the expression, and
                    ' only the first matching row is used.
                    dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITOc.ClaveTrabajador & "'")
                    If dr.Length > 0 Then
                        mSaldoVacaciones = dr(0).Item("SALDO")
                        mPresVacaciones = dr(0).Item("PRESTACION")
                        mDurVacaciones = dr(0).Item("DURACION")
                        mCONCEPTOSc.Item("20B").Cap1 = mSaldoVacaciones
                        mCONCEPTOSc.Item("20B").Cap2 = mPresVacaciones
                        mCONCEPTOSc.Item("20B").Cap3 = mDurVacaciones
                    End If
                End If
            End If

            mCONCEPTOSc.Item("20B").Cap1 = mSaldoVacaciones
            mCONCEPTOSc.Item("20B").Cap2 = mPresVacaciones
            mCONCEPTOSc.Item("20B").Cap3 = mDurVacaciones

            mCONCEPTOSc.Item("20B").Total = mSaldoVacaciones * mTRABAJADORc.SueldoDiario
            mCONCEPTOSc.Item("20B").Exento = 0
            mCONCEPTOSc.Item("20B").Gravado = mCONCEPTOSc.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus. When captured, the first non-zero of Cap1 and Cap2 is taken as the
    ''' amount. Otherwise the days run from January 1 of the leaving year, or the hire date if
    ''' later, to the leaving date, less absences. The exempt split applies either way, and PGR1
    ''' is not updated here.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)


        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADOR

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR

            Dim mDiasAguinaldo As Integer
            Dim mAguinaldo As Double
            Dim mFACTOR_PROPORCIONAL As Double
            Dim mAGUINALDO_MONTO As Double
            Dim mAGUINALDO_EXENTO As Double

            If mCONCEPTOSc.Item("30").Capturado = True Then
                If mCONCEPTOSc.Item("30").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("30").Total = mCONCEPTOSc.Item("30").Cap1
                ElseIf mCONCEPTOSc.Item("30").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("30").Total = mCONCEPTOSc.Item("30").Cap2
                Else
                    mCONCEPTOSc.Item("30").Total = 0
                End If
            Else
                ' The year is that of the leaving date.
                Dim FechaInicialAguinaldo As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                If mFINIQUITO.FechaIngreso >= FechaInicialAguinaldo Then FechaInicialAguinaldo = mFINIQUITO.FechaIngreso

                Dim dtTable As DataTable
                Dim mFiltro As String
                Dim mNoAsistencias As Integer = 0
                Dim mAusentismos As Integer = 0


                ' GetAusentismos rows count when dated within the span and typed F, P, X or S; a
                ' Nothing table counts as zero.
                dtTable = mTRABAJADORc.GetAusentismos
                If Not dtTable Is Nothing Then
                    mFiltro = "(fecha_ausentismo>=#" & Format(FechaInicialAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    mNoAsistencias = dtTable.Select(mFiltro).Length
                End If

                If Not gdtINCAPACIDADES Is Nothing Then
                    ' Incapacity rows are matched by worker and by a date range written in
                    ' dd/MM/yyyy form; a Nothing table counts as zero.
                    mFiltro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(FechaInicialAguinaldo, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                    mAusentismos = gdtINCAPACIDADES.Select(mFiltro).Length
                End If

                ' Example: a span of 90 days with 2 absences and 1 incapacity gives 87 days;
                ' PrestacionAguinaldo 15 gives 15 / 365 × 87 = 3.575 days in Cap1, and
                ' SueldoDiario 300 gives 1072.60.
                mDiasAguinaldo = DateDiff(DateInterval.Day, FechaInicialAguinaldo, mFINIQUITO.FechaBaja) + 1 - (mNoAsistencias + mAusentismos)
                mFACTOR_PROPORCIONAL = mTRABAJADORc.PrestacionAguinaldo / 365
                mAGUINALDO_EXENTO = 0

                Dim mDiasQ As Integer = mDiasAguinaldo

                mAGUINALDO_MONTO = mFACTOR_PROPORCIONAL * mDiasQ * mTRABAJADORc.SueldoDiario


                mCONCEPTOSc.Item("30").Cap1 = mFACTOR_PROPORCIONAL * mDiasQ
                mCONCEPTOSc.Item("30").Total = mAGUINALDO_MONTO


            End If
            ' The exempt room is 30 daily base amounts, UMA or SalarioMinimoDf as Exento_UMA
            ' picks, less the EX30 already accumulated for the year, floored at zero. Example: a
            ' base of 200 gives 6000; with 1000 accumulated the room is 5000, so 1072.60 is fully
            ' exempt, while 7000 would split into 5000 exempt and 2000 taxable.
            Dim mExento As Double
            '18-05-2021 validar acumulado anual ya provisionado 
            mExento = IIf(mCONCEPTOSc.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mExento -= mANUALES.Item("EX30").AcumuladoAnual
            mExento = IIf(mExento <= 0, 0, mExento)

            ' The three branches cover every case because the room is never negative; with no room
            ' left the whole total is taxable.
            If mCONCEPTOSc.Item("30").Total > mExento And mExento > 0 Then
                mCONCEPTOSc.Item("EX30").Total = mExento
                mCONCEPTOSc.Item("30").Exento = mExento
                mCONCEPTOSc.Item("30").Gravado = mCONCEPTOSc.Item("30").Total - mCONCEPTOSc.Item("30").Exento
            ElseIf mCONCEPTOSc.Item("30").Total <= mExento And mExento > 0 Then
                mCONCEPTOSc.Item("EX30").Total = mCONCEPTOSc.Item("30").Total
                mCONCEPTOSc.Item("30").Exento = mCONCEPTOSc.Item("30").Total
                mCONCEPTOSc.Item("30").Gravado = mCONCEPTOSc.Item("30").Total - mCONCEPTOSc.Item("30").Exento
            ElseIf mExento = 0 Then
                mCONCEPTOSc.Item("EX30").Total = 0
                mCONCEPTOSc.Item("30").Exento = 0
                mCONCEPTOSc.Item("30").Gravado = mCONCEPTOSc.Item("30").Total - mCONCEPTOSc.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Retirement gratuity as entry 32. When captured, Cap1 is days priced at SueldoDiario, else
    ''' Cap2 is an amount. Otherwise the first non-zero of the settlement's IndemnizacionMonto,
    ''' IndemnizacionMeses × 30 days or IndeminizacionDias is used, and Cap1 gets the day
    ''' equivalent. With all three zero, Cap1 and Total keep their earlier values. No exempt split
    ''' or PGR1 update happens here.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)


        Try

            If mCONCEPTOS.Item("32").Capturado = True Then
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                Else
                    mCONCEPTOS.Item("32").Total = 0
                End If
            Else
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Example: IndemnizacionMonto 12000 at SueldoDiario 400 stores 30 days in
                    ' Cap1; 3 months instead would give 90 days and 36000.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same scheme as p_32_GRATIFICACION_RETIRO_ for entry 32A, fed by the settlement's
    ''' AntiguedadMonto, AntiguedadMeses and AntiguedadDias in that priority.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)


        Try

            If mCONCEPTOS.Item("32A").Capturado = True Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium with the daily wage capped at twice the base, UMA when AplicaUma is the
    ''' text "SI" and SalarioMinimoDf otherwise. A captured Cap1 is a day count priced at the capped
    ''' wage, and Cap2 a ready amount. Otherwise Cap1 takes PrimaAntiguedad, and the total is capped
    ''' wage × PrimaAntiguedad × the worker's Antiguedad. Example: a base of 200 caps at 400;
    ''' SueldoDiario 500 with PrimaAntiguedad 12 and Antiguedad 5 gives 24000, while SueldoDiario
    ''' 350 gives 21000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)


        Try
            ' AplicaUma is compared as text here, whereas the other items use the Boolean
            ' Exento_UMA.
            Dim mSALARIO_BASE As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (mSALARIO_BASE * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSALARIO_BASE * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (mSALARIO_BASE * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (mSALARIO_BASE * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Savings fund payout for the worker's part as entry 44, fully exempt. When captured, the
    ''' first non-zero of Cap1 to Cap3 is the total and is added on top of any existing Exento.
    ''' Otherwise the saldo of 54 becomes Total and Exento, and the current 42 total is added to
    ''' both. EX44 is assigned this entry's Exento, and p_44A_LiquidacionFondoAhorroEmpresa later
    ''' adds to it, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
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
                    .Exento += .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When the saldo collection gives Nothing for 54, Total and Exento keep their
                    ' earlier values before 42 is added. Example: a saldo of 5000 and a 42 total
                    ' of 200 give a Total and Exento of 5200.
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
    ''' Company share of the savings fund as entry 44A, built like
    ''' p_44_LiquidacionFondoAhorroTrabajador from saldo 54A plus the current 42 total, but added
    ''' into EX44 so that EX44 ends up holding both shares. Example: 5200 exempt for 44 and 5200 for
    ''' 44A leave EX44 at 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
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
                    .Exento += .Total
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
    ''' Grocery vouchers. When captured the amount is Cap1. Otherwise a monthly parameter,
    ''' ValesDespensaSc when CategoriaFactor is "S" and ValesDespensaCc otherwise, is prorated by
    ''' days worked over the days in the period's starting month. Any positive amount then gets 1
    ''' added. The exempt part is written to EX49, EXEN and the item.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTOS_Anuales As CLS_COLLECTION_CONCEPTOS
        'con dias 
        Dim mDias As Double
        Dim mVales As Double
        Dim mMonto As Double, mPresSemantal As Double


        Try
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mCONCEPTOS_Anuales = mAnuales
            ' Days worked are DVIG + DVAC + DPEND, so the day counters must be set before this
            ' runs.
            mDias = mCONCEPTOSc.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total
            ' The limit is 30 daily base amounts rounded to a whole number. Example: a base of
            ' 207.44 gives 6223.2, rounded to 6223.
            Dim mExento As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            mExento = Math.Round(mExento, 0)

            If mCONCEPTOSc.Item("45").Capturado = True Then
                mVales = mCONCEPTOS.Item("45").Cap1

            Else
                If mTRABAJADORc.CategoriaFactor = "S" Then
                    mPresSemantal = gPARAMS02.ValesDespensaSc
                Else
                    mPresSemantal = gPARAMS02.ValesDespensaCc
                End If


                If mPresSemantal <> 0 Then
                    ' Example: a parameter of 1500 in a 30-day month with 15 days gives 750, which
                    ' becomes 751 after the step below.
                    Dim mDias_Mes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    mVales = ((mPresSemantal / mDias_Mes) * mDias)
                End If
            End If

            ' The 1 is added to captured and prorated amounts alike; zero or negative amounts stay
            ' as they are.
            If mVales > 0 Then
                mVales = mVales + 1
            End If
            mCONCEPTOSc.Item("45").Total = mVales

            Dim mExentoDespensa As Double

            ' The whole amount is exempt only if it plus the month's accumulated 45 stays within
            ' the limit; otherwise the exempt amount is set to the limit itself.
            mExentoDespensa = IIf((mCONCEPTOSc.Item("45").Total + mCONCEPTOS_Anuales.Item("45").AcumuladoMensual) <= mExento, mCONCEPTOSc.Item("45").Total, mExento)
            mCONCEPTOSc.Item("EX49").Total = mExentoDespensa

            mCONCEPTOSc.Item("EXEN").Total = mCONCEPTOSc.Item("EX49").Total
            ' PGR1 and EXEN are assigned rather than added to, so any amounts earlier steps left
            ' in them are replaced by this item's figures.
            mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("45").Total - mCONCEPTOSc.Item("EX49").Total
            mCONCEPTOSc.Item("45").Exento = mExentoDespensa
            mCONCEPTOSc.Item("45").Gravado = mCONCEPTOSc.Item("45").Total - mCONCEPTOSc.Item("45").Exento


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exchange rate difference. When captured, Total is Cap1. The Total, captured or left from
    ''' before, is added to PGR1 and is fully taxable either way.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSc = mCONCEPTOS
            If mCONCEPTOSc.Item("70").Capturado = True Then
                mCONCEPTOSc.Item("70").Total = mCONCEPTOSc.Item("70").Cap1
            End If
            mCONCEPTOSc.Item("PGR1").Total += mCONCEPTOSc.Item("70").Total
            mCONCEPTOSc.Item("70").Exento = 0
            mCONCEPTOSc.Item("70").Gravado = mCONCEPTOSc.Item("70").Total - mCONCEPTOSc.Item("70").Exento
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' ProcesarCalculoFiniquito calls this for the settlement tax rather than d_51_ISPT_. It hands
    ''' every argument, including the settlement's AplicaPagoSubs flag, to
    ''' CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                               ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                               ByVal AplicaPagoSubs As Boolean)

        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Monthly income tax projection. A captured 51, or else a captured 51A, skips the projection
    ''' and takes its Cap1 as Total when non-zero. Otherwise PGR1 is turned into a monthly figure,
    ''' taxed with the table row that GetTablaImpuestos113 picks, and scaled back to the days paid.
    ''' The result becomes IMP1 and, when positive, the 51 deduction. At month end a negative result
    ''' becomes a refund in 800 or is zeroed, according to Aplica_Dev_ISR.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try
            Dim mPERIODOc As CLS_PERIODO
            Dim mACUMULADOSc As CLS_COLLECTION_CONCEPTOS
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mDiasPeriodo As Double
            Dim mSueldo As Double
            Dim mLimInf As Double
            Dim mCuotaFija As Double
            Dim mTasa As Double
            Dim mImporte As Double
            Dim mISR As Double


            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO
            mACUMULADOSc = mANUALES

            If mCONCEPTOSc.Item("51").Capturado = True Then
                If mCONCEPTOSc.Item("51").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap1
                End If
            ElseIf mCONCEPTOSc.Item("51A").Capturado = True Then
                If mCONCEPTOSc.Item("51A").Cap1 <> 0 Then
                    '22-08-2024 se entra para ciclo anual OPD
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap1
                End If
            Else
                Dim mDiasMes As Double = 0
                Dim mDias As Double
                Dim mDiasAcumulados As Double
                Dim mSueldoDiario As Double
                Dim mISR_Mensual As Double
                Dim mSueldoDiarioMensual As Double

                ' The current and the month-to-date accumulated day counts both include DVIG, DVAC
                ' and DPEND.
                mDias = mCONCEPTOSc.Item("DVIG").Total + mCONCEPTOSc.Item("DVAC").Total + mCONCEPTOSc.Item("DPEND").Total
                mDiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                'EN EL PRIMER MES SE CALCULA SIEMPRE EJ. 25 SUELDOS X 200= 5000 / 25 DIAS TRABAJADOS = 200 * 30.4166
                If mPERIODOc.IsMesInicio = True Then
                    ' With no days, the PGR1 total is used as the monthly figure unchanged.
                    If mDias > 0 Then
                        mSueldoDiarioMensual = (mCONCEPTOSc.Item("PGR1").Total / mDias) * 30.4166
                    Else
                        mSueldoDiarioMensual = mCONCEPTOSc.Item("PGR1").Total
                    End If
                    '************************************************************************************
                    'B) SUELDO DIARIO PROYECTADO = (PERC. GRAV. MES + PERC. GRAV ACUMULADO) / (DÍAS TRABAJADOS MES + DÍAS TRABAJADOS ACUMULADOS) X 30.4166
                Else
                    ' Example: PGR1 6000 over 15 days plus 6000 accumulated over 15 days gives
                    ' 12000 / 30 × 30.4166 = 12166.64.
                    If (mDias + mDiasAcumulados) > 0 Then
                        mSueldoDiarioMensual = ((mCONCEPTOSc.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (mDias + mDiasAcumulados)) * 30.4166
                    Else
                        mSueldoDiarioMensual = mCONCEPTOSc.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If
                    '***********************************************************************************
                    'C) ESTA OPCION SOLO SE CONSIDERA CUANDO EXISTE CAPTURA DE SUELDO VARIABLE 
                    'PERCEPCIONES VARIABLES (SUELDO MENSUAL)

                    'PERCEPCIONES GRAVADAS (SUELDO MENSUAL)


                    '1. SE DIVIDE PERCEPCIONES GRAVADAS / EL CAP MENSUAL
                    '2. EL RESULTADO LO MULTIPLICAMOS POR 30.4166
                End If

                ' A captured PGR1 replaces the amount and is projected over this period's days
                ' only. With zero days, the captured amount is used as the monthly figure.
                If mCONCEPTOSc.Item("PGR1").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap1
                    mSueldoDiarioMensual = IIf(mDias > 0, (mCONCEPTOSc.Item("PGR1").Total / mDias) * 30.4166, mCONCEPTOSc.Item("PGR1").Total)
                ElseIf mCONCEPTOSc.Item("PGR1").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap2
                    mSueldoDiarioMensual = IIf(mDias > 0, (mCONCEPTOSc.Item("PGR1").Total / mDias) * 30.4166, mCONCEPTOSc.Item("PGR1").Total)
                ElseIf mCONCEPTOSc.Item("PGR1").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap3
                    mSueldoDiarioMensual = IIf(mDias > 0, (mCONCEPTOSc.Item("PGR1").Total / mDias) * 30.4166, mCONCEPTOSc.Item("PGR1").Total)
                End If
                '31-10-2018
                'Aqui que saque la Tabla de Impuesto que corresponde al sueldo diario Mensual.
                Dim mTabla As CLS_TABLAS_IMPUESTOS
                mTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoDiarioMensual)
                With mTabla
                    mLimInf = .LimiteInferior
                    mCuotaFija = .CuotaFija
                    mTasa = .Excedente / 100
                    ' The tax is the excess over LimiteInferior times Excedente taken as a
                    ' percentage, plus CuotaFija. Example: 12166.64 with a row of lower limit
                    ' 10000, fixed fee 1000 and 20 percent gives 2166.64 × 0.2 + 1000 = 1433.33.
                    mImporte = ((mSueldoDiarioMensual - mLimInf) * mTasa) + mCuotaFija
                End With
                If mPERIODOc.IsMesInicio = True Then
                    If mDias > 0 Then
                        ' In the first month only this period's days scale the tax back; with zero
                        ' days the monthly figure stands.
                        mImporte = (mImporte / 30.4166) * mDias
                    End If
                    mCONCEPTOSc.Item("IMP1").Total = mImporte
                Else
                    If (mDias + mDiasAcumulados) > 0 Then
                        ' Later in the month the tax is scaled to all days so far, and the month's
                        ' accumulated IMP1 is subtracted. Example: 1433.33 / 30.4166 × 30 =
                        ' 1413.70, so with 700 accumulated, IMP1 becomes 713.70.
                        mImporte = (mImporte / 30.4166) * (mDias + mDiasAcumulados)
                    End If
                    mCONCEPTOSc.Item("IMP1").Total = mImporte - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                mISR = mCONCEPTOSc.Item("IMP1").Total
                ' A zero or negative IMP1 gives no 51 deduction, and IMP1 keeps its negative value
                ' for the month-end step.
                If mISR > 0 Then
                    mCONCEPTOSc.Item("51").Total = mISR
                    mCONCEPTOSc.Item("51A").Total = 0
                Else
                    mCONCEPTOSc.Item("51").Total = 0
                    '22-08-2024 se entra para ciclo anual OPD
                    mCONCEPTOSc.Item("51A").Total = 0
                End If

                '28-08-2024 OPD
                If mPERIODOc.IsMesFin Then
                    ' sueldo sums day counts, not money: DVIG, SEPD, DPEND and DVAC less DAUS and
                    ' the absolute DINCAP, for this period plus the month's accumulation. Example:
                    ' 30 days with 2 absence days and a DINCAP of -1 give 27.
                    Dim dias_mes As Integer
                    Dim sueldo As Double = 0
                    dias_mes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODOc.FechaInicial), DateAndTime.Month(mPERIODOc.FechaInicial))
                    sueldo = sueldo + mCONCEPTOSc.Item("DVIG").Total + mCONCEPTOSc.Item("SEPD").Total _
                                + mCONCEPTOSc.Item("DPEND").Total + mCONCEPTOSc.Item("DVAC").Total
                    sueldo = sueldo - (mCONCEPTOSc.Item("DAUS").Total + IIf(mCONCEPTOSc.Item("DINCAP").Total < 0,
                                    (mCONCEPTOSc.Item("DINCAP").Total * -1), mCONCEPTOSc.Item("DINCAP").Total))

                    sueldo = sueldo + mACUMULADOSc.Item("DVIG").AcumuladoMensual + mACUMULADOSc.Item("SEPD").AcumuladoMensual _
                           + mACUMULADOSc.Item("DPEND").AcumuladoMensual + mACUMULADOSc.Item("DVAC").AcumuladoMensual
                    sueldo = sueldo - (mACUMULADOSc.Item("DAUS").AcumuladoMensual + IIf(mACUMULADOSc.Item("DINCAP").AcumuladoMensual < 0,
                                    (mACUMULADOSc.Item("DINCAP").AcumuladoMensual * -1), mACUMULADOSc.Item("DINCAP").AcumuladoMensual))

                    ' With refunds enabled and a negative IMP1, the absolute IMP1 goes to 800, 51
                    ' is cleared, and 51A becomes minus CRED / days in month × those day counts.
                    ' Example: CRED 400 in a 30-day month with 27 days gives a 51A of -360. When
                    ' PERC is not positive, IMP1, CRED and 800 are cleared.
                    If mTRABAJADORc.Aplica_Dev_ISR = True And mCONCEPTOSc.Item("IMP1").Total < 0 Then
                        mCONCEPTOSc.Item("800").Total = mCONCEPTOSc.Item("IMP1").Total * -1
                        mCONCEPTOSc.Item("51").Total = 0
                        mCONCEPTOSc.Item("51A").Total = (mCONCEPTOSc.Item("CRED").Total / dias_mes) * sueldo * -1

                        If mCONCEPTOSc.Item("PERC").Total <= 0 Then
                            mCONCEPTOSc.Item("IMP1").Total = 0
                            mCONCEPTOSc.Item("CRED").Total = 0
                            mCONCEPTOSc.Item("800").Total = 0
                        End If
                    ElseIf mTRABAJADORc.Aplica_Dev_ISR = False And mCONCEPTOSc.Item("IMP1").Total < 0 Then
                        ' Without refunds, a negative IMP1 clears IMP1, CRED, 51 and 51A.
                        mCONCEPTOSc.Item("IMP1").Total = 0
                        mCONCEPTOSc.Item("CRED").Total = 0
                        mCONCEPTOSc.Item("51").Total = 0
                        mCONCEPTOSc.Item("51A").Total = 0
                    End If
                End If
                '30-08-2024
            End If
            ' This check sits outside the projection branch, so a captured IMP1 applies even when
            ' 51 or 51A was captured, taking the first non-zero of Cap1 to Cap3.
            If mCONCEPTOSc.Item("IMP1").Capturado = True Then
                If mCONCEPTOSc.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap1
                ElseIf mCONCEPTOSc.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap2
                ElseIf mCONCEPTOSc.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra tax on annual items whose Reglamento is 86 and whose Total is positive: the bonus's
    ''' taxable part (30 less EX30), item 21 less EX21, and the full 04A. For each item, a monthly
    ''' share of amount / 365 × 30.4 is added to a base month of SueldoDiario × the days in the
    ''' period's month. The rise in ISPT over the base month gives a rate, which is applied to the
    ''' whole amount. The three results are added to 51B.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mConceptoAG As Double
        Dim mConceptoES As Double
        Dim mConceptoVA As Double
        Dim mConceptoBase As Double
        Dim mDiasBase As Double
        Dim mImporteAG As Double
        Dim mImporteES As Double
        Dim mImporteVA As Double
        Dim ImpNetoBase As Double
        Dim ImpNetoAG As Double
        Dim ImpNetoES As Double
        Dim ImpNetoVA As Double
        Dim mTasaAG As Double
        Dim mTasaES As Double
        Dim mTasaVA As Double
        Dim mMesBase As Integer
        Dim impNeto As Double

        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mIMPUESTOS As New CLS_IMPUESTOS
        Dim mIMPUESTOSAG86 As New CLS_IMPUESTOS
        Dim mIMPUESTOSVA86 As New CLS_IMPUESTOS

        Try

            mCONCEPTOSc = mCONCEPTOS
            'Base de la Prima Dominical y Gratificación Especial
            mMesBase = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            ' Example: SueldoDiario 300 in a 30-day month gives a base of 9000, whose ISPT is the
            ' reference for all three items.
            mDiasBase = mTRABAJADOR.SueldoDiario * mMesBase
            mIMPUESTOS.CalculoReglamento113_(mDiasBase)

            If mCONCEPTOSc.Item("30").Reglamento = 86 And mCONCEPTOSc.Item("30").Total > 0 Then
                'Gratificación Anual
                mConceptoAG = mCONCEPTOSc.Item("30").Total - mCONCEPTOSc.Item("EX30").Total
                mImporteAG = (mConceptoAG / 365) * 30.4
                impNeto = mDiasBase + mImporteAG
                mIMPUESTOSAG86.CalculoReglamento113_(impNeto)
                ImpNetoAG = mIMPUESTOSAG86.ISPT - mIMPUESTOS.ISPT
                If mImporteAG <> 0 Then
                    ' Example: a taxable bonus of 3650 gives a share of 304; if ISPT rises by 60,
                    ' the rate is 60 / 304 = 0.1974 and the tax is 3650 × 0.1974 = 720.39.
                    mTasaAG = ImpNetoAG / mImporteAG
                    ImpNetoAG = mConceptoAG * mTasaAG
                Else
                    ImpNetoAG = 0
                End If
            Else
                ImpNetoAG = 0
            End If

            'Prima Extraordinaria ANUAL.
            If mCONCEPTOSc.Item("21").Reglamento = 86 And mCONCEPTOSc.Item("21").Total > 0 Then
                mConceptoVA = mCONCEPTOSc.Item("21").Total - mCONCEPTOSc.Item("EX21").Total
                mImporteVA = (mConceptoVA / 365) * 30.4
                impNeto = mDiasBase + mImporteVA
                mIMPUESTOSVA86.CalculoReglamento113_(impNeto)
                ImpNetoVA = mIMPUESTOSVA86.ISPT - mIMPUESTOS.ISPT
                If mImporteVA <> 0 Then
                    mTasaVA = ImpNetoVA / mImporteVA
                    ImpNetoVA = mConceptoVA * mTasaVA
                Else
                    ImpNetoVA = 0
                End If
            Else
                ImpNetoVA = 0
            End If

            'ESTIMULO DE ANTIGUEDAD
            If mCONCEPTOSc.Item("04A").Reglamento = 86 And mCONCEPTOSc.Item("04A").Total > 0 Then
                mConceptoES = mCONCEPTOSc.Item("04A").Total
                mImporteES = (mConceptoES / 365) * 30.4
                impNeto = mDiasBase + mImporteES
                ' Item 04A reuses the mIMPUESTOSVA86 object from item 21 for its own
                ' recalculation.
                mIMPUESTOSVA86.CalculoReglamento113_(impNeto)
                ImpNetoES = mIMPUESTOSVA86.ISPT - mIMPUESTOS.ISPT
                If mImporteES <> 0 Then
                    mTasaES = ImpNetoES / mImporteES
                    ImpNetoES = mConceptoES * mTasaES
                Else
                    ImpNetoES = 0
                End If
            Else
                ImpNetoES = 0
            End If

            ' 51B is added to, so it keeps whatever it held before, and a second call in the same
            ' run adds the amounts again.
            mCONCEPTOSc.Item("51B").Total += ImpNetoAG + ImpNetoVA + ImpNetoES

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tax on a positive PGR3 at the effective rate of a base month. The rate is the ISPT, computed
    ''' without employment subsidy, on SueldoDiario × days in the month, divided by that base, and
    ''' it is applied to PGR3. Example: a base of 9000 with ISPT 900 gives 10 percent, so a PGR3 of
    ''' 5000 sets 51C to 500. When the base ISPT is zero or negative, 51C is left as it was.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mConcepto As Double
        Dim mDiasBase As Double
        Dim mDiasMes As Integer
        Dim mSueldoDiarioBase As Double
        Dim mTotalImporte As Double
        Dim mTasaNO As Double = 0
        Dim mTasaNOPago As Double
        Dim mImporteNO As Double
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

        Dim mTOTALPERC As Double

        Dim mIMPUESTOS As New CLS_IMPUESTOS

        Try
            mCONCEPTOSc = mCONCEPTOS
            mDiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            mSueldoDiarioBase = mTRABAJADOR.SueldoDiario * mDiasMes

            'PTU 30 DIAS
            If mCONCEPTOSc.Item("PGR3").Total > 0 Then
                mIMPUESTOS.CalculoReglamento113SinSubsEmp_(mSueldoDiarioBase)
                If mIMPUESTOS.ISPT > 0 Then
                    mTasaNO = mIMPUESTOS.ISPT / mSueldoDiarioBase
                    mTotalImporte = mCONCEPTOSc.Item("PGR3").Total * mTasaNO
                    mCONCEPTOSc.Item("51C").Total = mTotalImporte
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Union fee: only when captured is Total set, to Cap1 or 0; an uncaptured entry keeps its
    ''' Total.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            If mCONCEPTOSc.Item("58").Capturado = True Then
                If mCONCEPTOSc.Item("58").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("58").Total = mCONCEPTOSc.Item("58").Cap1
                Else
                    mCONCEPTOSc.Item("58").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry takes the first non-zero of Cap1 to Cap3; with none set, or when not
    ''' captured, Total is left unchanged.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS


            mCONCEPTOSc = mCONCEPTOS

            If mCONCEPTOSc.Item("60").Capturado = True Then
                If mCONCEPTOSc.Item("60").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("60").Total = mCONCEPTOSc.Item("60").Cap1
                ElseIf mCONCEPTOSc.Item("60").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("60").Total = mCONCEPTOSc.Item("60").Cap2
                ElseIf mCONCEPTOSc.Item("60").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("60").Total = mCONCEPTOSc.Item("60").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings fund return. A non-zero Cap1 or a captured entry takes Cap1, even when that is 0;
    ''' otherwise Cap2, then Cap3. With no captures the total is twice the year's accumulated 54,
    ''' less the year's accumulated 71, plus twice the current 54. Example: accumulated 54 of 5000,
    ''' accumulated 71 of 2000 and a current 54 of 200 give 10000 - 2000 + 400 = 8400.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mACUMULADOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS
            mACUMULADOSc = mACUMULADOS

            If mCONCEPTOSc.Item("71").Cap1 <> 0 Or mCONCEPTOSc.Item("71").Capturado Then
                mCONCEPTOSc.Item("71").Total = mCONCEPTOSc.Item("71").Cap1
            ElseIf mCONCEPTOSc.Item("71").Cap2 <> 0 Then
                mCONCEPTOSc.Item("71").Total = mCONCEPTOSc.Item("71").Cap2
            ElseIf mCONCEPTOSc.Item("71").Cap3 <> 0 Then
                mCONCEPTOSc.Item("71").Total = mCONCEPTOSc.Item("71").Cap3
            Else
                mCONCEPTOSc.Item("71").Total = mACUMULADOSc.Item("54").AcumuladoAnual * 2 - mACUMULADOSc.Item("71").AcumuladoAnual
                mCONCEPTOSc.Item("71").Total += mCONCEPTOSc.Item("54").Total * 2
            End If

        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Absence days for the period. Two helper counts and the number of the worker's gdtFALTAS rows
    ''' of type O in the period are summed into DAUS. When the first helper returns at least 1, DVIG
    ''' is cut by that count × 0.1666, and the cut is also added to DAUS. DVIG must already be set,
    ''' as the call order in ProcesarCalculoFiniquito ensures.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOc As CLS_PERIODO
            Dim mFaltasDescuento As Double
            Dim mFaltas As Double
            Dim mMontoDescuento As Double
            Dim mNoRegistros As Integer = 0

            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO


            mFaltasDescuento = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADORc.Clave, mPERIODOc.FechaInicial, mPERIODOc.FechaFinal)
            mFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADORc.Clave, mPERIODOc.FechaInicial, mPERIODOc.FechaFinal)

            ' Rows are matched on the worker key, on date text in dd/MM/yyyy form and on tipo O;
            ' each matching row counts as one.
            Dim mFiltro As String = "(cve146='" & mTRABAJADORc.Clave & "') and (fha194>='" & Format(mPERIODOc.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOc.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            mNoRegistros = gdtFALTAS.Select(mFiltro).Length


            ' Example: mFaltasDescuento 2, mFaltas 1 and one row give a cut of 0.3332 from DVIG
            ' and a DAUS of 1 + 2 + 0.3332 + 1 = 4.3332.
            If mFaltasDescuento >= 1 Then
                mMontoDescuento = mFaltasDescuento * 0.1666
                mCONCEPTOSc.Item("DVIG").Total -= mMontoDescuento
                mCONCEPTOSc.Item("DAUS").Total = mFaltas + mFaltasDescuento + mMontoDescuento + mNoRegistros
            Else
                mCONCEPTOSc.Item("DAUS").Total = mFaltas + mFaltasDescuento + mNoRegistros
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes the arguments to EXENTOS_INDEMNIZACION_G_; in ProcesarCalculoFiniquito it follows
    ''' items 32, 32A, 32B and 33, so their totals are already set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net settlement for cash payment: when TipoPago, trimmed and upper-cased, is EFECTIVO, FINI
    ''' becomes PERC minus DEDU; other payment types leave FINI alone.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same net figure for the TARJETA and CHEQUE payment types, so at most one of this method and
    ''' c_TOTA_FINI_NOMINA_EN_EFECTIVO_ sets FINI for a worker.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that falls before today. The day and month
    ''' are placed in the current year, and a hire on day 29 of month 2 becomes day 28 in a non-leap
    ''' year. If that date is before today it is returned; otherwise the same date is built for the
    ''' previous year. The text is day/month/year, and Convert.ToDateTime reads it in the current
    ''' culture's date order.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day
        Dim mStrFechaAniversario As String
        If mMes = 2 And mDia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                mStrFechaAniversario = mDia - 1 & "/" & mMes & "/" & Date.Now.Year.ToString
            Else
                mStrFechaAniversario = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
            End If
        Else
            mStrFechaAniversario = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If
        Dim mFechaAniversario As Date = Convert.ToDateTime(mStrFechaAniversario)
        ' DateDiff is positive only when the anniversary is before today, so on the anniversary
        ' day itself the previous year's date is used.
        If CInt(DateDiff(DateInterval.Day, mFechaAniversario, Date.Now)) > 0 Then
            Return mFechaAniversario
        Else
            If mMes = 2 And mDia = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    mStrFechaAniversario = mDia - 1 & "/" & mMes & "/" & Date.Now.Year - 1
                Else
                    mStrFechaAniversario = mDia & "/" & mMes & "/" & Date.Now.Year - 1
                End If
            Else
                mStrFechaAniversario = mDia & "/" & mMes & "/" & Date.Now.Year - 1
            End If
            mFechaAniversario = Convert.ToDateTime(mStrFechaAniversario)
            Return mFechaAniversario
        End If
    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker in an order the results depend on. Day counters
    ''' come first, then every earning item, then the PERC, EXEN and PGR1 totals, then balances and
    ''' deductions, the tax steps and the remaining deductions, and finally the totals and net pay.
    ''' Each call writes into mCONCEPTOS, which later calls read. The methods in this class show and
    ''' swallow their own errors; an exception that reaches this level is shown and rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO,
                                            ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters come first because the absence cut, vouchers and tax projection read
            ' DVIG, DVAC and DPEND.
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Salary comes from p_01_SUELDO_ with "F", not from p_01_SUELDO_FIN_ in this class.
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation runs as 20A, then the balance from p_20B_LiqSaldoVacaciones, then
            ' p_20B_VACACIONES_; only the last adds a captured 20B to PGR1.
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus receives mANUALES so it can subtract the exempt amount already
            ' used this year.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The PERC, EXEN and PGR1 totals are built once all earnings are set and before the
            ' deductions and tax that read them; PERC is computed again near the end.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO,
                                       mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            '51xx
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ' The Reglamento 86 and 79 steps add to 51B and set 51C after the main tax step has
            ' run.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_58_CUOTA_SINDICAL_, d_58A_CUOTA_INSCRIP_ and d_60_SEG_VIDA_CROC_ run only when
            ' PERC is positive, so a settlement without earnings skips them.
            If mCONCEPTOS.Item("PERC").Total > 0 Then
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are recomputed after all deductions, so the net payment steps that
            ' follow read final figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw without an argument rethrows the same exception with its stack trace intact.
            Throw
        End Try

    End Sub
End Class
