' Computes one worker's settlement: earnings, exempt and taxable splits, deductions and day
' counters. It adds settlement versions of the concept steps to CLS_RENVOTIX. The steps read and
' write entries of one shared CLS_COLLECTION_CONCEPTOS keyed by concept code, so a later step sees
' an earlier step's work only through the values left in that collection. Capturado and the Cap1
' to Cap3 fields act as manual overrides; otherwise values come from the worker, the settlement
' record, annual accumulations and the global parameters in gPARAMS02. Exempt parts go to
' EX-prefixed concepts, and taxable parts are added to PGR1 or PSGR, so the order of calls decides
' each base. ProcesarCalculoFiniquito runs the steps in a fixed order: day counters, earnings,
' totals, deductions and tax, provisions, then final totals; each concept method here reports its
' own exception in a message box and lets the run go on.
Imports Microsoft.VisualBasic.FileIO
Imports LORVAVEX.ESPIRIT.CALCULO.TIEMPO_EXTRA
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports Procnasa
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms
''' <summary>
''' Results are written into the collection passed in; none of the functions here assigns a return
''' value. Several steps add to PGR1, PSGR or EX44 instead of assigning to them, so running such a
''' step twice on the same collection adds its amount twice. Most steps use a capture when Capturado
''' is set or a capture field is nonzero, and compute from worker and settlement data otherwise.
''' </summary>
Public Class CLS_RENVOTIX_fin
    Inherits CLS_RENVOTIX

    Dim OPERACION As String

#Region "Horas Extras"

    ''' <summary>
    ''' Computes overtime 10 from double-rate hours or an amount, and 11 from triple-rate hours.
    ''' Concepts 17 and 18 come from days at double the wage or from an amount. Concepts 10, 17 and
    ''' 18 are split into exempt and taxable parts; the exempt parts are also written to EX10, EX17
    ''' and EX18, and the taxable parts are added to PGR1. The three share one exemption cap used up
    ''' in the order 10, 17, 18, so reordering the blocks changes how much each one may exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception inside ends the method with a message box and is not rethrown. Totals and
        ' PGR1 additions made before the exception stay in the collection, and the driver moves on
        ' to the next step with them.
        Try
            With mCONCEPTOS
                Dim mMULTIPLICADOR As Integer
                Dim mEXCENTO_A As Double
                Dim p As CLS_CONCEPTO
                With mTRABAJADOR
                    ' Only 10, 11 and EX10 are cleared here; 17, 18, EX17 and EX18 are not. When
                    ' 17 is not captured, EX17 keeps whatever it held before and still reduces the
                    ' exempt room that 18 gets below. Likewise, a total of 17 or 18 whose captures
                    ' select neither formula keeps its old value.
                    mCONCEPTOS("10").Total = 0
                    mCONCEPTOS("11").Total = 0
                    mCONCEPTOS("EX10").Total = 0
                    ' The multiplier comes from concept 10's Cap1 even when 10 is not captured,
                    ' and it is reused for the caps of 17 and 18. Below 9 the cap is five daily
                    ' units; from 9 upward it is ten. Example: daily UMA 100 with Cap1 = 10 gives
                    ' 100 * 5 * 2 = 1000.
                    mMULTIPLICADOR = IIf(mCONCEPTOS("10").Cap1 < 9, 1, 2)
                    ' When 10 is not captured its Total stays at the zero set above. EX10 is then
                    ' zero, so 17 and 18 compare against the full cap, and no Exento or Gravado is
                    ' written for 10.
                    If mCONCEPTOS("10").Capturado Then
                        ' Cap1 is hours and Cap2 is an amount. If both are filled in, neither
                        ' applies and Total stays at zero.
                        If mCONCEPTOS("10").Cap1 <> 0 And mCONCEPTOS("10").Cap2 = 0 Then
                            ' Double-rate hours on an eight-hour day. Example: wage 400 gives 50
                            ' an hour, so 3 hours pay 300.
                            mCONCEPTOS("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * mCONCEPTOS("10").Cap1
                        End If
                        ' Amount path: Cap2 is taken as the overtime amount with no reference to
                        ' hours or wage. It is then split against the cap in the same way as an
                        ' amount computed from hours.
                        If mCONCEPTOS("10").Cap1 = 0 And mCONCEPTOS("10").Cap2 <> 0 Then
                            mCONCEPTOS("10").Total = mCONCEPTOS("10").Cap2
                        End If
                        ' Example with the minimum-wage option: minimum wage 80 and Cap1 of 6
                        ' hours give 80 * 5 * 1 = 400. The Exento_UMA flag is read per concept, so
                        ' 10, 17 and 18 can each use a different base for their cap.
                        mEXCENTO_A = IIf(mCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mMULTIPLICADOR
                        ' At or below the minimum wage the whole overtime amount is exempt.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' For workers at or below the minimum wage, EX10 takes the whole total
                            ' and Gravado is zero. Nothing is added to PGR1 on this path, however
                            ' large the amount.
                            mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total
                            mCONCEPTOS("10").Exento = mCONCEPTOS("10").Total
                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                        Else
                            ' Half of the amount is exempt up to the cap. Example: 300 gives 150
                            ' exempt and 150 taxable.
                            If mCONCEPTOS("10").Total / 2 <= mEXCENTO_A Then
                                ' Half the total is exempt, so EX10 and Exento are equal. Gravado
                                ' is the other half, and that same half is what goes to PGR1 just
                                ' below.
                                mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total / 2
                                p = mCONCEPTOS("PGR1")
                                ' PGR1 is not reset in this method and only receives the taxable
                                ' part, so it keeps adding to whatever earlier steps left in it.
                                ' Changing the call order changes the taxable base.
                                p.Total += mCONCEPTOS("10").Total / 2
                                mCONCEPTOS("10").Exento = mCONCEPTOS("10").Total / 2
                                mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                            Else
                                ' Half the amount exceeds the cap, so the exempt part is the cap
                                ' itself. Example: cap 1000 and total 3000 give EX10 1000, Exento
                                ' 1000 and Gravado 2000, and 2000 is added to PGR1.
                                mCONCEPTOS("EX10").Total = mEXCENTO_A
                                p = mCONCEPTOS("PGR1")
                                p.Total += mCONCEPTOS("10").Total - mEXCENTO_A
                                mCONCEPTOS("10").Exento = mEXCENTO_A
                                mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                            End If
                        End If
                    End If
                    ' Concept 11 has no amount path and no exempt part. When it is not captured,
                    ' its Total stays at the zero from the reset and nothing reaches PGR1; when
                    ' captured, the whole amount is added to PGR1.
                    If mCONCEPTOS("11").Capturado Then
                        ' Triple-rate hours, paid in full as taxable. Example: wage 400 is 50 an
                        ' hour, so 150 an hour triple.
                        mCONCEPTOS("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * mCONCEPTOS("11").Cap1
                        p = mCONCEPTOS("PGR1")
                        p.Total += mCONCEPTOS("11").Total
                        mCONCEPTOS("11").Exento = 0
                        mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                    End If
                    ' If both Cap1 and Cap2 of 17 are filled in, or both are zero, Total is not
                    ' recalculated. Because 17 is not reset at the start of the method, whatever
                    ' it held is still split below.
                    If mCONCEPTOS("17").Capturado Then
                        If mCONCEPTOS("17").Cap1 <> 0 And mCONCEPTOS("17").Cap2 = 0 Then
                            ' Days at double the daily wage. Example: one day at 400 pays 800.
                            mCONCEPTOS("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * mCONCEPTOS("17").Cap1
                        End If
                        If mCONCEPTOS("17").Cap1 = 0 And mCONCEPTOS("17").Cap2 <> 0 Then
                            mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                        End If
                        ' Recomputed with 17's own Exento_UMA flag, so the cap compared below can
                        ' differ from the one used for 10 even though EX10 is subtracted from it.
                        mEXCENTO_A = IIf(mCONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mMULTIPLICADOR
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' Minimum-wage workers take the whole 17 total as exempt without
                            ' subtracting EX10, so the shared cap does not limit this path.
                            mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total
                            mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                        Else
                            ' Concepts 10, 17 and 18 share one exemption cap. The exempt amount
                            ' already taken by 10 is subtracted before 17 is exempted. Example:
                            ' cap 1000, EX10 150, 17 total 2000: half is 1000, plus 150 exceeds
                            ' 1000, so EX17 = 850 and 1150 goes to taxable.
                            If mCONCEPTOS("17").Total / 2 + mCONCEPTOS("EX10").Total <= mEXCENTO_A Then
                                ' Example inside the cap: cap 1000, EX10 150 and a 17 total of
                                ' 800. Half is 400, and 400 + 150 = 550 is within 1000, so EX17 is
                                ' 400 and 400 goes to PGR1.
                                mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total / 2
                                p = mCONCEPTOS("PGR1")
                                p.Total += mCONCEPTOS("17").Total / 2
                                mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total / 2
                                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            Else
                                ' Only the room left after EX10 is exempt, and the part added to
                                ' PGR1 is the total minus that room, the same as Gravado below. In
                                ' the 2000 example: 2000 - 850 = 1150.
                                mCONCEPTOS("EX17").Total = mEXCENTO_A - mCONCEPTOS("EX10").Total
                                p = mCONCEPTOS("PGR1")
                                p.Total += mCONCEPTOS("17").Total - mCONCEPTOS("EX17").Total
                                mCONCEPTOS("17").Exento = mEXCENTO_A - mCONCEPTOS("EX10").Total
                                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            End If
                        End If
                    End If
                    ' 18 follows the same pattern as 17 with its own Exento_UMA flag. Its room is
                    ' reduced by both EX10 and EX17, so an uncaptured 17 whose EX17 was left from
                    ' earlier still narrows what 18 may exempt.
                    If mCONCEPTOS("18").Capturado Then
                        If mCONCEPTOS("18").Cap1 <> 0 And mCONCEPTOS("18").Cap2 = 0 Then
                            mCONCEPTOS("18").Total = mTRABAJADOR.SueldoDiario * 2 * mCONCEPTOS("18").Cap1
                        End If
                        If mCONCEPTOS("18").Cap1 = 0 And mCONCEPTOS("18").Cap2 <> 0 Then
                            mCONCEPTOS("18").Total = mCONCEPTOS("18").Cap2
                        End If
                        mEXCENTO_A = IIf(mCONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mMULTIPLICADOR
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' Minimum-wage workers take the whole 18 amount as exempt, ignoring
                            ' EX10 and EX17.
                            mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total
                            mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                        Else
                            ' Here the cap is reduced by the exempt amounts already taken by both
                            ' 10 and 17, so 18 only gets what is left of it.
                            If mCONCEPTOS("18").Total / 2 + mCONCEPTOS("EX10").Total + mCONCEPTOS("EX17").Total <= mEXCENTO_A Then
                                ' Inside the remaining room, half of 18 is exempt and the other
                                ' half is added to PGR1 as taxable.
                                mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total / 2
                                p = mCONCEPTOS("PGR1")
                                p.Total += mCONCEPTOS("18").Total / 2
                                mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total / 2
                                mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                            Else
                                ' Example: cap 1000, EX10 150, EX17 500 and an 18 total of 1000.
                                ' Half is 500, and 500 + 650 exceeds 1000, so EX18 is 350; the
                                ' other 650 is taxable and is added to PGR1.
                                mCONCEPTOS("EX18").Total = mEXCENTO_A - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                                p = mCONCEPTOS("PGR1")
                                p.Total += mCONCEPTOS("18").Total - mCONCEPTOS("EX18").Total
                                mCONCEPTOS("18").Exento = mEXCENTO_A - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                                mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & Ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Computes Sunday premium 19 from a count of Sundays and splits it into EX19 and a taxable
    ''' part, adding the taxable excess to PGR1. Nothing is reset first. When 19 is captured with
    ''' both counts at zero, or when an exclusion ends the method, 19 and EX19 keep their earlier
    ''' totals.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOPE As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap2 takes precedence over Cap1. Both are counts of Sundays, multiplied by
                    ' the daily wage and the premium rate. The exempt cap is one daily UMA or
                    ' minimum wage per Sunday. Example: wage 400, rate 0.25, 2 Sundays gives 200;
                    ' with a cap of 80 per day, 160 is exempt and 40 is taxable.
                    If mCONCEPTOS("19").Cap1 <> 0 Or mCONCEPTOS("19").Cap2 <> 0 Or mCONCEPTOS("19").Capturado Then
                        If mCONCEPTOS("19").Cap2 <> 0 Then
                            mCONCEPTOS("19").Total = mCONCEPTOS("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mTOPE = IIf(mCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The comparison is strict, so a total exactly equal to the per-Sunday
                            ' cap is fully exempt and adds nothing to PGR1.
                            If mCONCEPTOS("19").Total > mTOPE * mCONCEPTOS("19").Cap2 Then
                                mCONCEPTOS("EX19").Total = mTOPE * mCONCEPTOS("19").Cap2
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("19").Total - (mTOPE * mCONCEPTOS("19").Cap2)
                                mCONCEPTOS("19").Exento = mTOPE * mCONCEPTOS("19").Cap2
                                mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                            Else
                                ' Within the cap the whole premium is exempt and PGR1 is not
                                ' touched.
                                mCONCEPTOS("EX19").Total = mCONCEPTOS("19").Total
                                mCONCEPTOS("19").Exento = mCONCEPTOS("19").Total
                                mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                            End If
                        ElseIf mCONCEPTOS("19").Cap1 <> 0 Then
                            ' A nonblank code excludes the worker only when it is a whole entry of
                            ' the comma-separated list. The exclusions apply only to the Cap1
                            ' path; an amount in Cap2 is always paid.
                            If mTRABAJADOR.TipoTrabajador.Trim() <> "" AndAlso InStr("," & gPARAMS02.NoPagaPrimaDominicalTT.Replace(" ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                                ' Clearing Capturado and leaving early means no 19 or EX19 values
                                ' are written, so any totals already set on them stay as they are.
                                mCONCEPTOS("19").Capturado = False
                                Exit Function
                            End If
                            ' The department and position lists are tested the same way as the
                            ' worker-type list, in that order. The first match ends the method, so
                            ' the later checks never run for that worker.
                            If mTRABAJADOR.ClaveDepartamento.Trim() <> "" AndAlso InStr("," & gPARAMS02.NoPagaPrimaDominicalDepto.Replace(" ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                                mCONCEPTOS("19").Capturado = False
                                Exit Function
                            End If
                            If mTRABAJADOR.ClavePuesto.Trim() <> "" AndAlso InStr("," & gPARAMS02.NoPagaPrimaDominicalPuesto.Replace(" ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                                mCONCEPTOS("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is DOMINGO gets no computed
                            ' premium either. This check runs only on the Cap1 path, after the
                            ' three list checks.
                            If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                                mCONCEPTOS("19").Capturado = False
                                Exit Function
                            End If
                            mCONCEPTOS("19").Total = mCONCEPTOS("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mTOPE = IIf(mCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Same split as the Cap2 branch, with Cap1 as the count. Example: cap
                            ' 80 and 3 Sundays allow 240 exempt, so a premium of 300 leaves 60
                            ' taxable and adds 60 to PGR1.
                            If mCONCEPTOS("19").Total > mTOPE * mCONCEPTOS("19").Cap1 Then
                                mCONCEPTOS("EX19").Total = mTOPE * mCONCEPTOS("19").Cap1
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("19").Total - (mTOPE * mCONCEPTOS("19").Cap1)
                                mCONCEPTOS("19").Exento = mTOPE * mCONCEPTOS("19").Cap1
                                mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                            Else
                                mCONCEPTOS("EX19").Total = mCONCEPTOS("19").Total
                                mCONCEPTOS("19").Exento = mCONCEPTOS("19").Total
                                mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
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
    ''' Sets proportional vacation 20A as days in Cap1 and an amount in Total. Captured values win.
    ''' Otherwise any termination key other than F09 accrues days from the last anniversary, and F09
    ''' reads days from a company table keyed by whole years of service. Afterwards the days are
    ''' copied to DVACF, and to concept 21's Cap1 with its flag set when 21 holds no captures. The
    ''' handler sits inside the With blocks and covers all of this.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' Captured vacation is Cap1 days times the wage, or else the Cap2 amount. It
                    ' is fully taxable.
                    If mCONCEPTOS("20A").Capturado Then
                        ' When Cap1 is zero, Cap2 is used even if it is also zero, which gives a
                        ' Total of zero. A nonzero Cap1 ignores Cap2 entirely.
                        If mCONCEPTOS("20A").Cap1 <> 0 Then
                            mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap2
                        End If
                        mCONCEPTOS("20A").Exento = 0
                        mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                    Else
                        ' The key is trimmed before the comparison, so padding does not matter. An
                        ' empty key, or any value other than F09, takes the accrual path.
                        If Not mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                            Dim mDIAS As Integer
                            Dim mFACTOR, mTOTALFACTOR, mTOTAL As Double
                            Dim FechaUltimoAniv As Date

                            With mCONCEPTOS
                                ' Concept 21 is cleared so the block after the branches can set it
                                ' again from the days computed here.
                                CType(mCONCEPTOS("21"), CLS_CONCEPTO).Cap1 = 0
                                mCONCEPTOS("21").Capturado = False
                                ' Starting value of the accumulated factor. It is zero, so the
                                ' result is only the accrual since the last anniversary.
                                Dim mUA As Double = 0
                                ' The last anniversary on or before the termination date is the
                                ' start of the current vacation year. If termination falls before
                                ' this year's anniversary, it steps back one year.
                                FechaUltimoAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                                If mFINIQUITO.FechaBaja < FechaUltimoAniv Then
                                    FechaUltimoAniv = DateAdd(DateInterval.Year, -1, FechaUltimoAniv)
                                End If

                                ' Inclusive day count. Example: anniversary 1 Mar and termination
                                ' 31 Mar give 31 days.
                                mDIAS = DateDiff(DateInterval.Day, _
                                                 FechaUltimoAniv, _
                                                 mFINIQUITO.FechaBaja) + 1


                                ' Vacation days earned accrue daily. Example: 12 days a year over
                                ' 73 days is 12 / 365 * 73 = 2.4 days, and at a wage of 400 that
                                ' pays 960.
                                mFACTOR = mTRABAJADOR.PrestacionVacaciones / 365
                                mTOTALFACTOR = mUA
                                mTOTALFACTOR += mFACTOR * mDIAS
                                mTOTAL = mTOTALFACTOR * mTRABAJADOR.SueldoDiario
                                Dim mPrimaVacaciones = mCONCEPTOS("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                                ' Cap1 holds fractional days, such as 2.4. This is the value that
                                ' DVACF and concept 21 receive after the branches.
                                mCONCEPTOS("20A").Cap1 = mTOTALFACTOR
                                mCONCEPTOS("20A").Total = mTOTAL
                                ' Only this computed path adds vacation pay to PGR1; the captured
                                ' and F09 paths do not.
                                mCONCEPTOS("PGR1").Total += mTOTAL
                                mCONCEPTOS("20A").Exento = 0
                                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                            End With
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                            With mCONCEPTOS
                                CType(mCONCEPTOS("21"), CLS_CONCEPTO).Cap1 = 0
                                mCONCEPTOS("21").Capturado = False
                                Dim mDiasVacacCmpnyCia As Double
                                Dim mDIAS As Integer
                                Dim dtVacaciones As DataTable
                                Dim rw As DataRow

                                ' F09 counts from the hire date rather than from the last
                                ' anniversary, including both ends. Example: 800 days gives 800 \
                                ' 365 = 2 whole years as the lookup key.
                                mDIAS = DateDiff(DateInterval.Day, _
                                        mFINIQUITO.FechaIngreso, _
                                        mFINIQUITO.FechaBaja) + 1

                                ' The lookup key is years of service as a whole number, never less
                                ' than 1.
                                mDIAS = mDIAS \ 365
                                mDIAS = CInt(Decimal.Truncate(mDIAS))
                                mDIAS = IIf(mDIAS <= 0, 1, mDIAS)
                                mDiasVacacCmpnyCia = 0

                                ' A table that is not Nothing is assumed to have at least one row;
                                ' Rows(0) is read without a count check. A DBNull in the column
                                ' counts as zero days.
                                dtVacaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDIAS)
                                ' When the lookup returns Nothing, the days stay at zero, so 20A
                                ' and the days passed on to DVACF and concept 21 are all zero.
                                If dtVacaciones IsNot Nothing Then
                                    rw = dtVacaciones.Rows(0)
                                    mDiasVacacCmpnyCia = IIf(Not IsDBNull(rw("VACACIONES_DIF")), rw("VACACIONES_DIF"), 0)
                                End If
                                ' The days are kept as a Double, so a fractional VACACIONES_DIF
                                ' passes unchanged to Cap1, DVACF and concept 21. This path runs
                                ' only when 20A is not captured, so overwriting Cap1 loses no
                                ' capture.
                                mCONCEPTOS("20A").Cap1 = mDiasVacacCmpnyCia
                                mCONCEPTOS("20A").Total = mDiasVacacCmpnyCia * mTRABAJADOR.SueldoDiario
                                mCONCEPTOS("20A").Exento = 0
                                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                            End With

                        End If
                    End If

                    ' DVACF keeps the vacation days whichever branch set them.
                    mCONCEPTOS("DVACF").Total = mCONCEPTOS("20A").Cap1
                    ' Concept 21 takes the vacation days from 20A only when it has no captured
                    ' flag, no Cap1 and no Cap3. The non-captured branches above clear Cap1 and
                    ' the flag, so in those branches this always fires unless Cap3 was entered.
                    ' Setting Capturado here sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                    ' path, so 20A must run before 21.
                    If (mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False) _
                        AndAlso ((CType(mCONCEPTOS("21"), CLS_CONCEPTO).Cap1) = 0 And (mCONCEPTOS("21").Capturado = False)) Then
                        mCONCEPTOS("21").Cap1 = mCONCEPTOS("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function


    ''' <summary>
    ''' Pays the vacation balance 20B as days times the daily wage, fully taxable, with no PGR1
    ''' addition here. Days come from a captured Cap1 or, when PagaVac is SI, from the first row of
    ''' gdtVACACIONESSALDOS for the worker key. That row also supplies the entitlement and duration
    ''' stored in Cap2 and Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mFINIQUITO
                        Dim mrValoresVac() As DataRow
                        Dim mDias As Integer = 0
                        Dim mPrestacion As Integer = 0
                        Dim mDuracion As Integer = 0
                        ' A captured Cap1 is used as days. Otherwise the balance is read only when
                        ' PagaVac is "SI", with quotes doubled for the Select filter.
                        If mCONCEPTOS("20B").Capturado Then
                            mDias = mCONCEPTOS("20B").Cap1
                        Else
                            ' No trimming is done, so a padded PagaVac value does not match and
                            ' zero days are paid. When 20B is not captured and PagaVac is anything
                            ' other than SI, Total becomes zero.
                            If mFINIQUITO.PagaVac = "SI" Then
                                ' The worker key goes into the filter with its single quotes
                                ' doubled, so a key that contains a quote still forms a valid
                                ' Select expression.
                                mrValoresVac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                                ' No matching row leaves all three values at zero, so the payout
                                ' is zero.
                                If mrValoresVac.Length > 0 Then
                                    ' Only the first matching row is read. Its values convert to
                                    ' Integer on assignment, so a DBNull in SALDO, PRESTACION or
                                    ' DURACION throws, and the catch shows the message.
                                    mDias = mrValoresVac(0)("SALDO")
                                    mPrestacion = mrValoresVac(0)("PRESTACION")
                                    mDuracion = mrValoresVac(0)("DURACION")
                                    mCONCEPTOS("20B").Cap1 = mDias
                                    mCONCEPTOS("20B").Cap2 = mPrestacion
                                    mCONCEPTOS("20B").Cap3 = mDuracion
                                End If
                            End If
                        End If
                        ' Always written back, so in the captured path Cap2 and Cap3 become zero.
                        mCONCEPTOS("20B").Cap1 = mDias
                        mCONCEPTOS("20B").Cap2 = mPrestacion
                        mCONCEPTOS("20B").Cap3 = mDuracion
                        ' Example: 6 days at a wage of 400 give 2400, all of it taxable.
                        mCONCEPTOS("20B").Total = mDias * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("20B").Exento = 0
                        mCONCEPTOS("20B").Gravado = mCONCEPTOS("20B").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends prima vacacional 21 to the captured or the proportional calculation.
    ''' p_20A_VacacionesProporcion can set 21's Capturado flag and Cap1, so the branch taken here
    ''' depends on 20A having run first, as it does in the driver.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' A nonzero Cap3 also selects the captured path.
                        If mCONCEPTOS("21").Capturado Or (mCONCEPTOS("21").Cap3 <> 0) Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, _
                                                             mPERIODO, _
                                                             mCONCEPTOS, _
                                                             mCONCEPTOSANUALES)
                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                                                                mPERIODO, _
                                                                mCONCEPTOS, _
                                                                mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus 30 from captures; from days since the later of 1 January of the
    ''' termination year and the hire date, less certain absences; or, for F09, from the company
    ''' table. The bonus is then split against a yearly exemption reduced by what EX30 has already
    ''' accumulated in mANUALES. Nothing is added to PGR1 here, and the split also runs for captured
    ''' amounts.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            With mTRABAJADOR
                Try
                    ' A captured Cap1 is taken as an amount, not as days.
                    If mCONCEPTOS("30").Capturado Then
                        If mCONCEPTOS("30").Cap1 <> 0 Then
                            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1
                        ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                        Else
                            mCONCEPTOS("30").Total = 0
                        End If
                    Else
                        ' Trimmed comparison as in p_20A_VacacionesProporcion: any key other than
                        ' F09, including an empty one, takes the day-count path.
                        If Not mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                            Dim mDIAS, mFACTOR, mTOTAL As Double
                            Dim mDIASAUS As Integer
                            Dim mFILTHO As String
                            ' The year start comes from the year of FechaBaja. For workers hired
                            ' that year, the count starts at the hire date instead.
                            Dim FECHA_Aguinaldo As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString()
                            ' A hire date on or after 1 January of the termination year replaces
                            ' the start, so a worker hired during the year counts only from the
                            ' hire date.
                            If mFINIQUITO.FechaIngreso >= FECHA_Aguinaldo Then
                                FECHA_Aguinaldo = mFINIQUITO.FechaIngreso
                            End If
                            ' When the absence table is Nothing, mDIASAUS stays at its default
                            ' zero and every calendar day in the span counts.
                            Dim dtAusen As DataTable = mTRABAJADOR.GetAusentismos()
                            If dtAusen IsNot Nothing Then
                                ' Absence types F, P, X and S are excluded from the year-end bonus
                                ' days. Dates go into # literals in MM/dd/yyyy form, the form
                                ' DataTable filter expressions read.
                                mFILTHO = "(fecha_ausentismo>=#" & Format(FECHA_Aguinaldo, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                                ' Each matching row counts as one day, so two rows on the same
                                ' date reduce the count by two.
                                mDIASAUS = dtAusen.Select(mFILTHO).Length
                            End If
                            ' Example: 1 Jan to 31 Mar is 90 days; with 5 absences that leaves 85.
                            ' With 15 bonus days a year this gives 15 / 365 * 85 = 3.49 days, and
                            ' at a wage of 400 that is about 1397.
                            mDIAS = DateDiff(DateInterval.Day, _
                                             FECHA_Aguinaldo, _
                                             mFINIQUITO.FechaBaja) + 1 - mDIASAUS
                            mFACTOR = mTRABAJADOR.PrestacionAguinaldo / 365
                            Dim ivDIAS As Integer = mDIAS
                            ' Factor times days times wage. Example: a bonus entitlement of 15, 85
                            ' days and a wage of 400 give 15 / 365 * 85 * 400, about 1397, while
                            ' Cap1 keeps the 3.49 days.
                            mTOTAL = mFACTOR * ivDIAS * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS("30").Cap1 = mFACTOR * ivDIAS
                            mCONCEPTOS("30").Total = mTOTAL
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                            ' Unlike the vacation step, the table value is stored in an Integer. A
                            ' fractional AGUINALDO_DIF is rounded to whole days on assignment,
                            ' with halves going to the even number.
                            Dim mDiasVacacCmpnyCia As Integer
                            Dim mDIAS As Integer
                            Dim dtVacaciones As DataTable
                            Dim rw As DataRow

                            mDIAS = DateDiff(DateInterval.Day, _
                                    mFINIQUITO.FechaIngreso, _
                                    mFINIQUITO.FechaBaja) + 1

                            mDIAS = mDIAS \ 365
                            mDIAS = CInt(Decimal.Truncate(mDIAS))
                            mDIAS = IIf(mDIAS <= 0, 1, mDIAS)
                            mDiasVacacCmpnyCia = 0

                            ' Called with the same arguments as in p_20A_VacacionesProporcion, so
                            ' both steps look up the same years-of-service key.
                            dtVacaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDIAS)
                            If dtVacaciones IsNot Nothing Then
                                rw = dtVacaciones.Rows(0)
                                ' A DBNull in AGUINALDO_DIF counts as zero days.
                                mDiasVacacCmpnyCia = IIf(Not IsDBNull(rw("AGUINALDO_DIF")), rw("AGUINALDO_DIF"), 0)
                            End If
                            mCONCEPTOS("30").Cap1 = mDiasVacacCmpnyCia
                            mCONCEPTOS("30").Total = mDiasVacacCmpnyCia * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                    ' The exemption is applied after every path above, captured amounts included.
                    Dim nlLimite As Double
                    ' The exemption is 30 daily UMA or minimum wages, less what EX30 has already
                    ' exempted this year, floored at zero. Example: UMA 100 gives 3000; with 1000
                    ' already exempt, 2000 is left.
                    nlLimite = (IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, (gPARAMS02.SalarioMinimoDf) * 30))
                    ' Reads the yearly accumulation of EX30 from mANUALES, not the EX30 written in
                    ' this run's collection.
                    nlLimite -= CType(mANUALES("EX30"), CLS_CONCEPTO).AcumuladoAnual
                    nlLimite = IIf(nlLimite < 0, 0, nlLimite)

                    ' Example: a remaining limit of 2000 and a bonus of 2600 give EX30 2000,
                    ' Exento 2000 and Gravado 600. A bonus of 1500 falls to the next branch and is
                    ' fully exempt.
                    If mCONCEPTOS("30").Total > nlLimite And nlLimite > 0 Then
                        mCONCEPTOS("EX30").Total = nlLimite
                        mCONCEPTOS("30").Exento = nlLimite
                        mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

                    ElseIf mCONCEPTOS("30").Total <= nlLimite And nlLimite > 0 Then
                        mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                        mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                        mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

                    ElseIf nlLimite = 0 Then
                        ' Once the yearly exemption is used up, the whole bonus is taxable.
                        mCONCEPTOS("EX30").Total = 0
                        mCONCEPTOS("30").Exento = 0
                        mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

                    End If
                Catch ex As Exception
                    MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Sets indemnity 32 as days in Cap1 and an amount in Total, from captures or from the
    ''' settlement's seniority and indemnity fields. Exento and Gravado are not set here. For F05
    ''' the daily rate is Cap3 rather than the worker's daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mcXP As CLS_CONCEPTO = mCONCEPTOS("32")
            With mcXP
                ' When captured and not F05, Cap1 is days times the wage, otherwise Cap2 or Cap3
                ' is an amount. A captured F05 falls into the else branch and is recalculated.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Captured days come first, then a Cap2 amount, then a Cap3 amount. If all
                    ' three are zero, Total is zero.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mFINIQUITO.ClaveFiniquito = "F05" Then
                        ' Sources are tried in order: amount, months, indemnity days, then
                        ' seniority days. Only the first nonzero one is used. If all are zero,
                        ' Cap1 and Total keep their previous values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Days are derived back from the amount. Example: 12000 / 400 = 30
                            ' days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months convert at 30 days each. Example: 3 months are 90 days, and
                            ' at a wage of 400 that is 36000.
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05, Cap3 takes the place of the daily wage in every formula, so it
                        ' has to hold that rate.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            ' Example: 2 months with a Cap3 of 350 give Cap1 60 and Total 21000.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity 32A as days and amount. A capture supplies the year factor in Cap1 and
    ''' the amount in Cap2. Otherwise the factor is years of seniority from AntiguedadDias, rounded
    ''' up from a fraction of 0.49. Cap1 and Total are recalculated only for F03 or an Antiguedad of
    ''' 15 or more.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mTOPE As Double
            Dim dIDEM As Double

            mTOPE = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("32A").Capturado Then
                dIDEM = mCONCEPTOS("32A").Cap1
                ' The captured amount in Cap2 stands unless the F03 or 15-year rule below
                ' recomputes it.
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ' Years come from seniority days. A fraction of 0.49 or more rounds up; below that
                ' the fraction is kept. Example: 1000 days is 2.74 years, so 3; 900 days is 2.466
                ' years, which stays as it is.
                dIDEM = mFINIQUITO.AntiguedadDias
                dIDEM = dIDEM / 365
                ' The Double is converted to Decimal for Truncate, so the test looks at the
                ' fractional part of the years. Example: 2.74 years has a fraction of 0.74.
                If dIDEM - Decimal.Truncate(dIDEM) >= 0.49 Then
                    dIDEM = Decimal.Truncate(dIDEM) + 1
                Else
                    dIDEM = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' Only F03 terminations or seniority of 15 or more recalculate, and both write the
            ' same values. In those cases a captured Total from Cap2 is overwritten.
            If dIDEM > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 is the factor times Antiguedad times 365. Example: a factor of 3 and an
                    ' Antiguedad of 2 give 3 * 730 = 2190, and at a wage of 400 a Total of 876000.
                    mCONCEPTOS("32A").Cap1 = dIDEM * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = dIDEM * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            ' Recorded as fully taxable here; the exempt split is done later in
            ' c_EXENTOS_INDEMNIZACION_.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the retirement bonus 32B from Cap1 when captured. When not captured, Total keeps its
    ''' earlier value, and no exempt split or PGR1 entry is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes seniority premium 33 from captured days or a captured amount. Otherwise it uses
    ''' PrimaAntiguedad days per year times rounded years, with the daily base capped at twice the
    ''' UMA or the minimum wage. Exento and Gravado are not set in this method.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mTOPE As Double

            ' The daily base is capped at twice the daily UMA or minimum wage. Example: wage 500
            ' with UMA 100 is capped at 200, so 12 captured days pay 2400.
            mTOPE = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado Then
                ' Captured days use the same capped daily base as the computed path below.
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > mTOPE * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mTOPE * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    ' A captured amount in Cap2 is taken as it is, without the cap.
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else

                Dim dIDEM As Double
                ' The years come from mFINIQUITO.Antiguedad, while the 15-year test below reads
                ' mTRABAJADOR.Antiguedad, so the two values decide different things. Example: 4.6
                ' years become 5, and 4.3 years become 4.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    dIDEM = mFINIQUITO.Antiguedad
                    ' Unlike 32A, a fraction below 0.49 is dropped here rather than kept.
                    If (dIDEM - Decimal.Truncate(dIDEM)) >= 0.49 Then
                        dIDEM = Decimal.Truncate(dIDEM) + 1
                    Else
                        dIDEM = Decimal.Truncate(dIDEM)
                    End If
                    ' The comparison is strict. A wage exactly at twice the cap uses the wage,
                    ' which gives the same result as using the cap.
                    If mTRABAJADOR.SueldoDiario > mTOPE * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Capped daily base times the days per year in PrimaAntiguedad times
                        ' years. Example: 200 * 12 * 5 = 12000.
                        mCONCEPTOS("33").Total = ((mTOPE * 2) * mFINIQUITO.PrimaAntiguedad) * dIDEM
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example under the cap: wage 150, PrimaAntiguedad 12 and 5 years give 150
                        ' * 12 * 5 = 9000.
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * dIDEM
                    End If

                End If
                ' When neither F03 nor 15 years of seniority applies, the premium is not
                ' recalculated and keeps its previous value. When both apply, this repeats the
                ' same calculation.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    dIDEM = mFINIQUITO.Antiguedad
                    If (dIDEM - Decimal.Truncate(dIDEM)) >= 0.49 Then
                        dIDEM = Decimal.Truncate(dIDEM) + 1
                    Else
                        dIDEM = Decimal.Truncate(dIDEM)
                    End If
                    If mTRABAJADOR.SueldoDiario > mTOPE * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((mTOPE * 2) * mFINIQUITO.PrimaAntiguedad) * dIDEM
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * dIDEM
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#Region "Fondo de Ahorro"
    ''' <summary>
    ''' Sets punctuality premium 40B from Cap1 when captured, adds its Total to PGR1 and records it
    ''' as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("40B").Capturado Then
                    mCONCEPTOS("40B").Total = mCONCEPTOS("40B").Cap1
                End If

                ' Added to PGR1 even when not captured, so a 40B total left by earlier steps is
                ' counted as well.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("40B").Total
                mCONCEPTOS("40B").Exento = 0
                mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets attendance premium 41A from the captures, adds it to PGR1 and records it as fully
    ''' taxable. Concept 53E is written only when 41A is captured. Otherwise 53E keeps its old
    ''' value, while 41A's existing Total still reaches PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If mCONCEPTOS("41A").Capturado Then
                    ' A nonzero Cap2 amount takes precedence over Cap1.
                    If mCONCEPTOS("41A").Cap2 <> 0 Then
                        mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap2
                    Else
                        mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap1
                    End If
                    ' The attendance amount is mirrored into 53E.
                    mCONCEPTOS("53E").Total = mCONCEPTOS("41A").Total
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41A").Total
                mCONCEPTOS("41A").Exento = 0
                mCONCEPTOS("41A").Gravado = mCONCEPTOS("41A").Total - mCONCEPTOS("41A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays 41C as captured days times the daily wage, for example 2 days at 400 make 800. The
    ''' Total is added to PGR1 and recorded as fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("41C").Capturado Then

                        mCONCEPTOS("41C").Total = mCONCEPTOS("41C").Cap1 * .SueldoDiario
                        ' 41C copies its amount into 40B. Since 40B was already added to PGR1 in
                        ' its own step, only the 41C total reaches PGR1.
                        mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                        ' 40B's split is overwritten too, so its Gravado follows 41C's amount
                        ' rather than what p_40B_PREMIO_PUNTUALIDAD_A_FIN_ set.
                        mCONCEPTOS("40B").Exento = 0
                        mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("41C").Total
                    mCONCEPTOS("41C").Exento = 0
                    mCONCEPTOS("41C").Gravado = mCONCEPTOS("41C").Total - mCONCEPTOS("41C").Exento
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's savings-fund payout 44, fully exempt, from captures or from balance 54
    ''' plus this settlement's contribution 42. It sets EX44, which
    ''' p_44A_LiquidacionFondoAhorroEmpresa then increases, and it adds nothing to PGR1.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCTFA As CLS_CONCEPTO = mCONCEPTOS("44")

            With mCTFA
                If .Capturado Then
                    ' Captured: the first nonzero of Cap1, Cap2 and Cap3 is the amount; all three
                    ' at zero give zero.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    ' Captured amounts are fully exempt.
                    .Exento = .Total
                    ' EX44 is assigned here and then increased by 44A, so 44 must run before 44A.
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento are not reset, so 42 is added on top
                    ' of whatever they held. With a balance they are replaced first. Example:
                    ' balance 5000 and contribution 200 give 5200 as both Total and Exento.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo

                    End If
                    '' Las aportaciones que se hayan hecho en el finiquito , se deben de considerar como saldo
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the company savings-fund payout 44A the same way, from balance 54A, and adds its
    ''' exempt amount to EX44. Contribution 42 is added here as well as in 44, so EX44 receives it
    ''' twice. Example: balances of 5000 and 5000 with a 42 of 200 give EX44 = 5200 + 5200 = 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCTFA As CLS_CONCEPTO = mCONCEPTOS("44A")
            With mCTFA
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
                    ' Captured amounts are fully exempt here as well, and they add to EX44 rather
                    ' than replace it.
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    ' As in 44, a missing 54A balance leaves Total and Exento unreset before 42 is
                    ' added.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo

                    End If
                    '' Las aportaciones que se hayan hecho en el finiquito , se deben de considerar como saldo
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Vales"
    ''' <summary>
    ''' Computes grocery vouchers 45 and mirrors them into 49, with the exempt part EX49 capped at
    ''' 30 daily UMA or minimum wages. A captured Cap1 is used as it is and is fully exempt.
    ''' Otherwise the amount depends on the worker type and the voucher days, and only the taxable
    ''' excess is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTOPE As Double
        Dim mFACTOR As Double
        Dim mCUAL As Double
        Dim mTOTAL As Double
        Dim mDIASMESSALARIO As Integer
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        Dim ltIngresoMA As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior( _
                                                      mTRABAJADOR.Clave.Trim(), mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim ltIngresoMNC As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual( _
                                                      mTRABAJADOR.Clave.Trim(), mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        ' Length of the month of the period's start date, used only to prorate the
                        ' monthly amount for types starting with S.
                        Dim lnDiasMes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                        ' Voucher days are the days worked plus seventh days plus pending days.
                        mDIASMESSALARIO = CInt(mCONCEPTOS("DVIG").Total)
                        mDIASMESSALARIO = mDIASMESSALARIO + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                        ' The exempt cap is 30 daily UMA or minimum wages.
                        mTOPE = (IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                        mTOTAL = 0
                        ' Zeroed first, so an exception before 45 is assigned again leaves it at
                        ' zero rather than at an earlier value.
                        mCONCEPTOS("45").Total = mTOTAL

                        ' A captured amount is fully exempt and is not capped.
                        If (mCONCEPTOS("45").Capturado) Then
                            mTOTAL = mCONCEPTOS("45").Cap1
                            mCONCEPTOS("45").Total = mTOTAL
                            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                            ' Gravado is zero on the captured path, and this branch adds nothing
                            ' to PSGR.
                            mCONCEPTOS("EX49").Total = mTOTAL
                            mCONCEPTOS("49").Exento = mTOTAL

                            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

                        Else
                            ' For worker types starting with S, the monthly amount in
                            ' ValesDespensaSc is prorated by calendar days. Example: 1500 in a
                            ' 30-day month with 10 days gives 500. Other types get wage times days
                            ' times ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                                mFACTOR = gPARAMS02.ValesDespensaSp
                                mTOTAL = ((gPARAMS02.ValesDespensaSc / lnDiasMes) * mDIASMESSALARIO)
                            Else
                                mFACTOR = gPARAMS02.ValesDespensaCp
                                ' Example: wage 400, 15 voucher days and a ValesDespensaCp of 0.1
                                ' give 600.
                                mTOTAL = (mTRABAJADOR.SueldoDiario * mDIASMESSALARIO) * mFACTOR
                            End If
                            mCONCEPTOS("45").Total = mTOTAL
                            ' Example: a total of 3500 with a cap of 3000 gives EX49 3000 and
                            ' Gravado 500, and 500 is added to PSGR.
                            mCUAL = IIf(mCONCEPTOS("45").Total <= mTOPE, mCONCEPTOS("45").Total, mTOPE)
                            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                            mCONCEPTOS("EX49").Total = mCUAL
                            mCONCEPTOS("49").Exento = mCUAL
                            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

                            ' The taxable excess goes to PSGR, not PGR1.
                            mCONCEPTOS("PSGR").Total += mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

                        End If
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the voucher complement 45A only when captured, from a Cap2 amount or from Cap1
    ''' prorated over the net days. Only the Cap1 amount is capped at 30 daily UMA or minimum wages.
    ''' The result is added to PGR1 as fully taxable. LoadKardexBasico is called on the worker
    ''' first.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            mCONCEPTOS("45A").Total = 0
                            Dim lnDiastrabajados As Double = 0

                            mTRABAJADOR.LoadKardexBasico()

                            Dim lnDiasMes As Double = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)

                            Dim lnTotalDiasMesAnterior As Double = 0

                            ' Net days are worked, vacation, seventh and pending days, minus
                            ' absences, plus DIASO. Example: 15 + 0 + 2 + 1 - 3 + 0 = 15.
                            lnDiastrabajados = mCONCEPTOS("DVIG").Total + _
                                                mCONCEPTOS("DVAC").Total + _
                                                mCONCEPTOS("SEPD").Total + _
                                                mCONCEPTOS("DPEND").Total

                            lnDiastrabajados -= mCONCEPTOS("DAUS").Total
                            lnDiastrabajados += mCONCEPTOS("DIASO").Total

                            lnTotalDiasMesAnterior = mANUALES("DVIG").AcumuladoMensual + _
                                                        mANUALES("DVAC").AcumuladoMensual + _
                                                        mANUALES("SEPD").AcumuladoMensual + _
                                                        mANUALES("DPEND").AcumuladoMensual

                            lnTotalDiasMesAnterior -= (mANUALES("DAUS").AcumuladoMensual)
                            lnTotalDiasMesAnterior += (mANUALES("DIASO").AcumuladoMensual)

                            Dim lnLimiteExcento As Double = _
                                    (IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

                            ' Math.Round rounds halves to the even neighbour, so 3112.5 becomes
                            ' 3112.
                            lnLimiteExcento = Math.Round(lnLimiteExcento, 0)

                            If mCONCEPTOS("45A").Capturado Then
                                ' Any nonzero Cap2 is treated as true and used as the amount.
                                If mCONCEPTOS("45A").Cap2 Then
                                    mCONCEPTOS("45A").Total = mCONCEPTOS("45A").Cap2
                                Else
                                    ' Cap1 is a monthly amount prorated over 30 days and capped at
                                    ' the rounded limit. Example: 900 over 20 days is 600; a limit
                                    ' of 3112.2 rounds to 3112.
                                    mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * lnDiastrabajados

                                    ' The limit applies only to the Cap1 path; a Cap2 amount is
                                    ' not capped.
                                    If mCONCEPTOS("45A").Total > lnLimiteExcento Then
                                        mCONCEPTOS("45A").Total = lnLimiteExcento
                                    End If

                                End If
                            End If


                            ' Fully taxable. When not captured the total stays zero because of the
                            ' reset above.
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("45A").Total

                            mCONCEPTOS("45A").Exento = 0
                            mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento


                        End With
                    End With
                End With

            End With
        Catch Ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box payout 49Y from the first nonzero capture, or else from balance 64.
    ''' Without a capture and without a 64 balance, Total keeps its earlier value. No exempt split
    ''' or PGR1 entry is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mcontemp As CLS_CONCEPTO = mCONCEPTOS("49Y")
            With mcontemp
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
                ElseIf mSALDOS("64") IsNot Nothing Then
                    .Total = mSALDOS("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets savings-box interest 49Z only from the first nonzero capture; otherwise Total keeps its
    ''' earlier value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mcontemp As CLS_CONCEPTO = mCONCEPTOS("49Z")
            With mcontemp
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Deducciones"
    ''' <summary>
    ''' Overridable wrapper for the settlement tax step. It passes everything, including the subsidy
    ''' flag, to CalculaISRFiniquitoIncisoC, so a derived class can replace the whole calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                              mPERIODO As CLS_PERIODO,
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                              mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 53 copies earning 45 when not captured, so it must run after
    ''' p_45_ValesDespensa_FIN, as it does in the driver. Example: a 45 of 1500 gives a 53 of 1500.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("53").Capturado Then
                    mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                Else
                    ' The deduction mirrors earning 45, with negative amounts treated as zero.
                    If mCONCEPTOS("45").Total < 0 Then
                        mCONCEPTOS("53").Total = 0
                    Else
                        mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                    End If
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes refund 54B from the first nonzero capture or from the fund balances. Without a
    ''' capture and without a 54 balance, Total keeps its earlier value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                        mPERIODO As CLS_PERIODO,
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' This year's accumulated 54B, subtracted only on the balance path.
            Dim nlAcumuladoExento = mANUALES("54B").AcumuladoAnual
            Dim mcXP As CLS_CONCEPTO = mCONCEPTOS("54B")
            With mCONCEPTOS
                With mcXP
                    ' Captured: the first nonzero of Cap1, Cap2 and Cap3 is the refund amount.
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
                    ElseIf mSALDOS("54") IsNot Nothing Then
                        ' Refund equals the worker and company balances, plus twice this
                        ' settlement's 42 contribution, minus what 54B has already accumulated
                        ' this year. Example: 5000 + 5000 + 2 * 200 - 1000 = 9400. Balance 54A is
                        ' read without a check whenever 54 exists.
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - nlAcumuladoExento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes union fee 58 after zeroing it. The fee is a captured Cap1, a fixed parameter
    ''' amount, three percent of the daily wage per payroll day for company 003, or, for company
    ''' 009, twice the fixed amount less 58A's monthly accumulation. Which one applies depends on
    ''' the category and the company.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOPE As Double
            mTOPE = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Zeroed first, so any path below that assigns nothing ends with 58 at zero.
                    mCONCEPTOS("58").Total = 0
                    ' The union fee is computed only when the worker has days counted in DVIG or
                    ' the fee was captured.
                    If mCONCEPTOS("58").Capturado Then
                        ' A captured Cap1 is charged whether or not DVIG has days.
                        mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                    ElseIf mCONCEPTOS("DVIG").Total <> 0 Then
                        ' VB's And binds tighter than Or, so this reads as (category S And nonzero
                        ' fee And company not in the list) Or (company 005 And branch not 005).
                        ' Company 005 is not in the list, so with category S and a nonzero fee it
                        ' gets the fixed fee on any branch. The second alternative also admits 005
                        ' on other branches without requiring category S or a nonzero fee.
                        If (.CategoriaFactor.Trim() = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And _
                            ((.ClaveCompania.Trim() <> "001") And _
                            (.ClaveCompania.Trim() <> "002") And _
                            (.ClaveCompania.Trim() <> "003") And _
                            (.ClaveCompania.Trim() <> "004") And _
                            (.ClaveCompania.Trim() <> "006") And _
                            (.ClaveCompania.Trim() <> "012") And _
                            (.ClaveCompania.Trim() <> "009")) Or _
                            (.ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() <> "005") Then

                            mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf (.CategoriaFactor.Trim() = "S") Then
                            If .ClaveCompania.Trim() = "003" Then
                                ' Three percent of the daily wage for each payroll day. Example:
                                ' 400 * 0.03 * 15 = 180.
                                mCONCEPTOS("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS("DNOM").Total
                            End If
                            ' Example: a fixed fee of 50 and 58A accumulated at 30 this month give
                            ' 70.
                            If .ClaveCompania.Trim() = "009" And mCONCEPTOS("DNOM").Total > 0 Then
                                ' Charges twice the fixed fee minus what 58A has accumulated this
                                ' month. It applies only when the payroll has days.
                                mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - (mANUALES("58A").AcumuladoMensual)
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
    ''' Charges life insurance 58A only for companies 009 and 012, category S and at least one
    ''' payroll day. Outside those conditions Total is not assigned, so it keeps its earlier value
    ''' instead of going to zero.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                            ' A payroll with fewer than one day in DNOM leaves 58A as it was,
                            ' captured or not.
                            If .CategoriaFactor.Trim() = "S" And mCONCEPTOS("DNOM").Total >= 1 Then
                                If mCONCEPTOS("58A").Capturado Then
                                    mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                                Else
                                    ' Tops the month up to 69. Example: 40 already accumulated
                                    ' gives 29. When 69 or more is already accumulated, Total is
                                    ' not touched.
                                    If mANUALES("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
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
    ''' Same conditions as 58A, applied to deduction 58B, which is topped up to 5 for the month.
    ''' Example: 2 already accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                            If .CategoriaFactor.Trim() = "S" And mCONCEPTOS("DNOM").Total >= 1 Then
                                If mCONCEPTOS("58B").Capturado Then
                                    mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                                Else
                                    ' Tops the month up to 5. When 5 or more is already
                                    ' accumulated, Total is left unchanged.
                                    If mANUALES("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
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

#End Region
    ''' <summary>
    ''' Computes housing insurance 66 only when deduction 56 has an amount: captured values, or
    ''' whatever is missing from the bimonthly policy amount. Otherwise 66 is zero. The driver skips
    ''' this step entirely when DVIG is not above zero; 66 then keeps its earlier value instead of
    ''' being zeroed.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    ' The housing insurance applies only when deduction 56 has an amount, so 56
                    ' must be computed first.
                    If mCONCEPTOS("56").Total <> 0 Then
                        ' Captured: the first nonzero of Cap1, Cap2 and Cap3 is the amount.
                        If mCONCEPTOS("66").Capturado Then
                            If mCONCEPTOS("66").Cap1 <> 0 Then
                                mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                            ElseIf mCONCEPTOS("66").Cap2 <> 0 Then
                                mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap2
                            ElseIf mCONCEPTOS("66").Cap3 <> 0 Then
                                mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap3
                            Else
                                ' Reached only when all three captures are zero, so the total is
                                ' Cap1, which is zero.
                                mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                            End If
                        Else
                            ' Charges only what is missing from the policy amount for the
                            ' two-month period. Example: policy 15, already 5, so 10.
                            If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS("66").Total = 0
                            End If
                        End If
                    Else
                        mCONCEPTOS("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets overdraft 99 from Cap1 when captured; otherwise Total keeps its earlier value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("99").Capturado Then
                    mCONCEPTOS("99").Total = mCONCEPTOS("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#Region "Calculo de Dias"
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Fecha1, Fecha2 As Date
                        Dim mDatos As DataTable
                        Dim mFiltro As String
                        Dim mDias As Integer = 0
                        If mCONCEPTOS("DINCAP").Capturado Then
                            mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                        Else
                            ' With cut type A the window is the cut dates, otherwise the period
                            ' dates. If the last movement falls inside the window, counting starts
                            ' from it.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                Fecha1 = mPERIODO.FechaCorteInicial
                                Fecha2 = mPERIODO.FechaCorteFinal
                            Else
                                Fecha1 = mPERIODO.FechaInicial
                                Fecha2 = mPERIODO.FechaFinal
                            End If
                            ' Example: a window from the 1st to the 15th with a last movement on
                            ' the 10th counts rows from the 10th to the 15th.
                            If mTRABAJADOR.FechaUltimoMov >= Fecha1 And mTRABAJADOR.FechaUltimoMov <= Fecha2 Then
                                Fecha1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            mDatos = mTRABAJADOR.GetAusentismos()
                            If mDatos IsNot Nothing Then
                                mFiltro = "(fecha_ausentismo>=#" & Format(Fecha1, "MM/dd/yyyy") & "#) AND " & _
                                         "(fecha_ausentismo<=#" & Format(Fecha2, "MM/dd/yyyy") & "#) AND " & _
                                         "(tipo_ausentismo IN ('I'))"
                                ' Each matching row counts as one day.
                                mDias = mDatos.Select(mFiltro).Length
                            End If
                            ' Zero when there is no absence table, because mDias starts at zero.
                            mCONCEPTOS("DINCAP").Total = mDias
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences into DIASF from gdtFALTAS when PagoVigencia is NO, capped at six
    ''' for payroll type 1. A capture overrides the count. Otherwise DIASF keeps its value, and when
    ''' derived, both Cap1 and Total receive the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDias As Integer = 0
                        Dim mFiltro As String
                        Dim Fecha1, Fecha2 As Date
                        If mCONCEPTOS("DIASF").Capturado Then
                            mCONCEPTOS("DIASF").Total = mCONCEPTOS("DIASF").Cap1
                        Else
                            ' Only when PagoVigencia is "NO" is DIASF derived; otherwise it keeps
                            ' its value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Fecha1 = mPERIODO.FechaCorteInicial
                                    Fecha2 = mPERIODO.FechaCorteFinal
                                Else
                                    Fecha1 = mPERIODO.FechaInicial
                                    Fecha2 = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= Fecha1 And mTRABAJADOR.FechaUltimoMov <= Fecha2 Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches only the worker key in cve146, with its
                                ' quotes doubled, so every row in gdtFALTAS for that worker
                                ' counts.
                                mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')"
                                mDias = gdtFALTAS.Select(mFiltro).Length
                                ' For payroll type 1, the count is capped at six.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mDias > 6 Then
                                    mDias = 6
                                End If
                                ' Cap1 is overwritten with the derived count, so after this step
                                ' DIASF carries the same number in both fields.
                                mCONCEPTOS("DIASF").Cap1 = mDias
                                mCONCEPTOS("DIASF").Total = mDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days DVIG as DiasTrabajados minus DVAC, so DVAC must already be set, unless
    ''' Cap1 or the captured flag supplies DVIG. ProcesarCalculoFiniquito calls
    ''' c_DVIG_DiasTrabajados, not this method.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A nonzero Cap1 counts as a capture even when the flag is off.
                        If mCONCEPTOS("DVIG").Cap1 <> 0 Or mCONCEPTOS("DVIG").Capturado Then
                            mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Cap1
                        Else
                            ' With PagoConfianza off, for SA workers, or outside month-end
                            ' periods, DVIG is simply DiasTrabajados minus DVAC.
                            If gPARAMS02.PagoConfianza Then

                                ' For month-end periods of at least 15 days, non-SA workers are
                                ' capped at 15 days minus vacation. Example: 18 days worked with 3
                                ' on vacation gives 12.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 Then

                                        ' Only more than 15 days hits the ceiling; exactly 15 goes
                                        ' to the else branch and gives the same result.
                                        If mTRABAJADOR.DiasTrabajados > 15 Then
                                            mCONCEPTOS("DVIG").Total = 15 - mCONCEPTOS("DVAC").Total
                                        Else
                                            ' Example: 12 days worked with 3 on vacation give 9.
                                            mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total
                                        End If
                                    Else
                                        mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total

                                    End If

                                Else
                                    mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total

                                End If
                            Else
                                mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total

                            End If
                        End If
                        ' Vacation days can exceed days worked, so the result is floored at zero.
                        If mCONCEPTOS("DVIG").Total < 0 Then
                            mCONCEPTOS("DVIG").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE in the cut window into DAUS, then
    ''' subtracts them from DVIG with a floor of zero. ProcesarCalculoFiniquito calls
    ''' c_DAUS_DiasDeAusentismos, not this method.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mMES As Integer = CInt(.FechaCorteFinal.Month.ToString()) - 1
                        Dim mAno As Integer = .FechaCorteFinal.Year.ToString()

                        Dim freheda20 As Date
                        Dim freheda15 As Date

                        ' The previous month wraps from January to December of the prior year.
                        If mMES <= 0 Then
                            mMES = 12
                            mAno = mAno - 1
                        End If
                        freheda20 = "23/" & mMES & "/" & mAno
                        freheda15 = "22/" & .FechaCorteFinal.Month.ToString() & "/" & .FechaCorteFinal.Year.ToString()

                        Dim mDatos As DataTable
                        Dim mFiltro As String
                        ' Stays at its default zero when there is no absence table, so DAUS is
                        ' zero and DVIG is unchanged.
                        Dim mDias As Integer
                        mDatos = mTRABAJADOR.GetAusentismos()
                        If mDatos IsNot Nothing Then
                            ' Any row of these absence types counts as a day, including
                            ' incapacity.
                            mFiltro = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                 "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                 "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            mDias = mDatos.Select(mFiltro).Length

                        End If

                        mCONCEPTOS("DAUS").Total = 0
                        mCONCEPTOS("DAUS").Total = mDias
                        With mCONCEPTOS("DVIG")
                            ' Absences are subtracted from DVIG, so DVIG must already be computed.
                            ' Calling this twice subtracts twice.
                            .Total -= mCONCEPTOS("DAUS").Total
                            If mCONCEPTOS("DVIG").Total < 0 Then
                                mCONCEPTOS("DVIG").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
#End Region
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDif As Double
        Dim mTOT As Double
        Try
            With mCONCEPTOS
                ' The net pay is rounded to whole units and the leftover goes to REDO, which is
                ' then added to DEDU so that PERC minus DEDU still equals the rounded TOTA.
                ' Example: 1234.56 rounds to 1235, REDO is -0.44 and DEDU drops by 0.44.
                mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                mTOT = (mCONCEPTOS("TOTA").Total)
                ' Math.Round with no mode rounds halves to the even neighbour, so 1234.5 becomes
                ' 1234 and 1235.5 becomes 1236.
                mTOT = Math.Round(mTOT, 0)
                mDif = mCONCEPTOS("TOTA").Total - mTOT
                ' Rounding the difference to cents keeps REDO a two-decimal amount.
                mDif = Math.Round(mDif, 2)
                mCONCEPTOS("REDO").Total = mDif
                mCONCEPTOS("TOTA").Total = mTOT
                mCONCEPTOS("DEDU").Total += mCONCEPTOS("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_, passing it the concept collection that holds the indemnity
    ''' totals, and reports any exception in a message box.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. Day counters come first because the earnings
    ''' read them, earnings come before the PERC, EXEN and PGR1 totals, and deductions and tax come
    ''' after. Every called step catches its own errors and shows a message box, so a failing step
    ''' does not stop the run; the later steps use whatever values it left behind.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO,
                                        LiqPrestamos As Boolean)
        Try

            ' Among the day counters, only DIASF and DINCAP use the settlement methods of this
            ' class. DAUS and DVIG use c_DAUS_DiasDeAusentismos and c_DVIG_DiasTrabajados, so the
            ' _FIN versions in this class are not part of this run.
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
            ' Later steps read these counters. Vouchers 45 and 45A read DVIG, SEPD, DPEND, DAUS,
            ' DVAC and DIASO; the union fee steps read DNOM and DVIG; and housing steps 56 and 66
            ' run only when DVIG is above zero.
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Seventh days apply only to weekly payrolls other than type 6.
            If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then
                ' When skipped, SEPD keeps whatever value it already held, and
                ' p_45_ValesDespensa_FIN and p_45A_ComplementoVales_FIN_ still add it.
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
            ' From here on, overtime, the Sunday premium, accrued vacation, premiums 40B to 41C
            ' and complement 45A add their taxable parts to PGR1 before c_PGR1_PERCEPCION_GRAVADA_
            ' runs.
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
            ' The regular vacation step runs before the settlement's proportional vacation, the
            ' vacation balance and prima vacacional.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs before 20B and 21 because it may mark concept 21 as captured.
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
            ' Indemnity 32, 32A, retirement bonus 32B and seniority premium 33 are computed in
            ' sequence before their exempt split.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32 through 33 so that the indemnity totals exist.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Fund contribution 42 must exist before 44 and 44A add it to the payouts.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Vouchers 45 run before deduction 53, which copies them, and before the totals.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Interest 49Z runs before payout 49Y; neither reads the other.
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Generic earnings are applied after every specific earning and before the totals.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Deductions follow the PERC, EXEN and PGR1 totals that tax and caps read.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' The subsidy flag comes from the settlement record; LiqPrestamos from the caller goes
            ' only to the deduction applier above.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, _
                                          mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Housing credit and housing insurance are skipped when there are no worked days. 56
            ' runs before 66, which reads it.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' For company 009, 58 subtracts 58A's monthly accumulation from mANUALES, not the 58A
            ' computed in this run, so running 58A first would not change it.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions run after every deduction and before the final totals.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is recomputed after the provisions and adjustments.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & Ex.Message)
            ' Unlike the individual steps, the driver rethrows after its message, so the caller
            ' also sees exceptions raised outside the per-step handlers.
            Throw
        End Try
    End Sub


End Class
