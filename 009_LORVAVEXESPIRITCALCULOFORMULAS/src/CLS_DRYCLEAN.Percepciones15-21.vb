' Computes one family of payroll earnings for a worker. Each method reads a concept's captured
' values (Cap1, Cap2, Cap3 and the Capturado flag) from the concept collection and works out its
' Total from them, often with the worker's SueldoDiario. It then splits that Total into Exento and
' Gravado, always keeping Gravado = Total - Exento. Most methods also add the Total to the shared
' "PGR1" concept, and some update exempt accumulators ("EX17", "EX18", "EX19", "EX21") or day
' counters ("DVAC", "DFXV", "SEPD"). The vacation methods read values that earlier ones write, so
' p_20 and p_20A must run before p_20B and p_20C.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.UTILERIAS
Imports MINETRA.PROCNASA
Imports LORVAVEX.DATOS

Partial Public Class CLS_DRYCLEAN
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "PERCEPCIONES"
    ''' <summary>
    ''' Total is Cap1 days times SueldoDiario plus the amount in Cap2, for example 2 × 300 + 50 =
    ''' 650. The whole amount is taxed. Any exception is shown in a MessageBox and not rethrown, and
    ''' the function returns no value; every method below handles errors the same way.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When the concept was captured, a zero Cap1 forces the day portion to 0 before
                ' Cap2 is added. When it was not captured, Cap1 is used as it stands.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Cap2 is added after the day amount in both branches, so a flat amount can be
                ' paid with or without days.
                .Item("15").Total += .Item("15").Cap2
                ' PGR1 is a running sum that every earning in this file adds to, so it relies on
                ' being reset before the first of these methods runs for a worker.
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total comes straight from Cap1 only when the concept was captured. Otherwise Total keeps
    ''' whatever value it already held, and that value is still added to PGR1 and fully taxed.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("15A").Capturado Then
                    .Item("15A").Total = .Item("15A").Cap1
                End If
                .Item("PGR1").Total += .Item("15A").Total
                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If Cap1 is zero, Total is not reassigned, so Cap2 is added onto the value Total already
    ''' held. If Cap1 is nonzero, Total becomes Cap1 × SueldoDiario + Cap2.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
#Region "EVENTOS ESPECIALES"
    ''' <summary>
    ''' Total is taken directly from Cap1, whether or not the concept was captured, and the whole
    ''' amount is taxed.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the method above: Total = Cap1, added to PGR1, fully taxed.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 replaces Total only for a captured concept; an uncaptured one keeps its existing Total,
    ''' which is still added to PGR1.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado Then
                    .Item("16C").Total = .Item("16C").Cap1
                End If
                .Item("PGR1").Total += .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only pattern as P_16C: Total = Cap1 when captured, then PGR1 and a fully taxed
    ''' split.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16D").Capturado Then
                    .Item("16D").Total = .Item("16D").Cap1
                End If
                .Item("PGR1").Total += .Item("16D").Total
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PRIMAS"
    ''' <summary>
    ''' Total = Cap1 × SueldoDiario + Cap2. Half of it is exempt, capped at 5 times the value from
    ''' GetSalarioMinimo_ when Cap1 &lt; 2, and at 10 times otherwise. Example with a minimum of
    ''' 200: Cap1 = 1 and SD = 400 gives Total 400 and half 200, which is under the cap of 1000, so
    ''' Exento = 200 and Gravado = 200.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' The Cap1 threshold picks the cap. For example, Cap1 = 3 and SD = 1000 give
                    ' Total 3000 and half 1500, which is under 10 × 200 = 2000, so Exento = 1500.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > mEXENTO * 5 Then
                            .Item("17").Exento = mEXENTO * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mEXENTO * 10 Then
                            .Item("17").Exento = mEXENTO * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is incremented, not assigned, because 17, 17A and 17B all add their
                    ' exempt parts into it.
                    .Item("EX17").Total += .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' For a captured concept, Total is Cap1 days × SueldoDiario, and Cap1 is also recorded as the
    ''' day count in DFXV. The half-of-total exemption with a 5× or 10× cap is applied only when
    ''' Total is nonzero. Otherwise Exento and Gravado both stay 0. This method does not add to
    ''' PGR1.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If .Item("17A").Capturado Then
                    .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DFXV").Total = .Item("17A").Cap1
                End If
                ' Both parts are reset first, so a zero Total leaves Exento and Gravado at 0
                ' instead of values from an earlier run.
                .Item("17A").Exento = 0
                .Item("17A").Gravado = 0
                If .Item("17A").Total <> 0 Then
                    If .Item("17A").Cap1 < 2 Then
                        If .Item("17A").Total / 2 > mEXENTO * 5 Then
                            .Item("17A").Exento = mEXENTO * 5
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2
                        End If
                    Else
                        If .Item("17A").Total / 2 > mEXENTO * 10 Then
                            .Item("17A").Exento = mEXENTO * 10
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2
                        End If
                    End If
                    ' Adds onto EX17 alongside concepts 17 and 17B.
                    .Item("EX17").Total += .Item("17A").Exento
                    .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Here Cap1 holds the amount itself, not days. PGR1 is credited only when the concept was
    ''' captured. The exemption then follows the same half-of-total rule with the 5× or 10×
    ''' minimum-wage cap, keyed on Cap1 &lt; 2, and only when Total is nonzero.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                        .Item("PGR1").Total += .Item("17B").Total
                    End If
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = 0
                    ' A zero Total skips the exemption, and the Exento and Gravado values just
                    ' reset to 0 are kept.
                    If .Item("17B").Total <> 0 Then
                        If .Item("17B").Cap1 < 2 Then
                            If .Item("17B").Total / 2 > mEXENTO * 5 Then
                                .Item("17B").Exento = mEXENTO * 5
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        Else
                            If .Item("17B").Total / 2 > mEXENTO * 10 Then
                                .Item("17B").Exento = mEXENTO * 10
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        End If
                        .Item("EX17").Total += .Item("17B").Exento
                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same formula and exemption rule as concept 17: Total = Cap1 × SueldoDiario + Cap2,
    ''' and half is exempt, capped at 5× or 10× the minimum.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > mEXENTO * 5 Then
                            .Item("18").Exento = mEXENTO * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > mEXENTO * 10 Then
                            .Item("18").Exento = mEXENTO * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is assigned rather than added to, so only this concept's exempt part is
                    ' kept there.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium as days × SueldoDiario × gPARAMS02.PrimaDominical. The exempt
    ''' part is at most one UMA_Diario or SalarioMinimoDf per day, chosen by the concept's
    ''' Exento_UMA flag. Nothing is computed unless Cap1, Cap2 or Capturado is set. This method
    ''' never adds to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mEXENTO As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("19").Cap1 <> 0) Or (.Item("19").Cap2 <> 0) Or (.Item("19").Capturado = True) Then
                        ' Cap2 takes priority over Cap1. When Cap2 is set, the exclusion lists and
                        ' rest-day checks below are skipped.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' IIf returns Object, which is converted to Double here. Example: Cap2
                            ' = 4, SD = 500 and a factor of 0.25 give Total 500. A limit of 200
                            ' per day allows 800, so all 500 is exempt and EX19 = 500.
                            mEXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mEXENTO * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mEXENTO * .Item("19").Cap2)
                                .Item("19").Exento = (mEXENTO * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' With only Cap1, the worker may be excluded. Excluded workers get
                        ' Capturado set to False, and Total, Exento and EX19 are left unchanged.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The parameter lists are comma-separated, and the key is wrapped in
                            ' commas so that only a whole entry matches. For example, ",A,"
                            ' matches ",A,B," but not ",AB,".
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                            ElseIf (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                                .Item("19").Capturado = False
                            Else
                                ' Uses the same formula and per-day exemption cap as the Cap2
                                ' branch, with Cap1 as the day count.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                mEXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (mEXENTO * .Item("19").Cap1) Then
                                    .Item("EX19").Total = mEXENTO * .Item("19").Cap1
                                    .Item("19").Exento = mEXENTO * .Item("19").Cap1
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
    ''' Pays vacation days at SueldoDiario. The days come either from the captured Cap1 or, when
    ''' nothing was captured, from the DVAC day counter. In the uncaptured case, the days and a
    ''' derived value are written back into Cap1 and Cap2, which p_20B and p_20C then read. The
    ''' whole amount is taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mVALOR As Double = 0
        Dim mDiasVacaciones As Double = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured Cap1 takes priority and is copied into DVAC, both Cap1 and Total,
                    ' so later concepts see the same day count. A captured Cap2 is used as a fixed
                    ' amount and leaves DVAC alone.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                            .Item("DVAC").Total = .Item("20").Cap1
                        ElseIf .Item("20").Cap2 <> 0 Then
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Uncaptured vacation is paid only when DVAC holds a positive day count.
                        ' Otherwise Total keeps its previous value.
                        If .Item("DVAC").Total > 0 Then
                            mDiasVacaciones = .Item("DVAC").Total
                            ' When the period category starts with "S", Cap2 stores days × 1.1666.
                            ' For example, 6 days give 6.9996. Other categories store 0. Total is
                            ' days × SueldoDiario in both cases.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                mVALOR = mDiasVacaciones * 1.1666
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mDiasVacaciones
                                .Item("20").Cap1 = mDiasVacaciones
                                .Item("20").Cap2 = mVALOR
                            Else
                                mVALOR = 0
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mDiasVacaciones
                                .Item("20").Cap1 = mDiasVacaciones
                                .Item("20").Cap2 = mVALOR
                            End If
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unused-vacation pay. For a captured concept, Total is Cap1 × SueldoDiario (0 when Cap1 is
    ''' zero), and Cap1 is copied into DVAC.Cap1. Otherwise the DVAC day total drives both Total and
    ''' Cap1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' No positive-value check here, unlike p_20, so a zero DVAC.Total sets Total
                    ' and Cap1 to 0.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid only to workers whose TipoFactor, trimmed, is exactly SA or SE. Total is reset to 0
    ''' first, so other workers end with 0.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("20B").Total = 0
                    ' The list is comma-delimited, and the key is wrapped in commas so that only
                    ' exact codes match.
                    If InStr(",SA,SE,", "," & mTRABAJADOR.TipoFactor.Trim & ",") <> 0 Then
                        If .Item("20B").Capturado Then
                            .Item("20B").Total = .Item("20B").Cap1
                        Else
                            ' The default is 6 per vacation day across concepts 20 and 20A. For
                            ' example, Cap1 values of 6 and 0 give 36. This depends on p_20 and
                            ' p_20A having set their Cap1 first.
                            .Item("20B").Total = (.Item("20").Cap1 + .Item("20A").Cap1) * 6
                        End If
                        .Item("PGR1").Total += .Item("20B").Total
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
                    End If 'GRATIFXVACACIONES
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only when the period category starts with "S". A captured Cap1 is used as the
    ''' amount. Otherwise the extra days are derived from the day count in 20.Cap1, paid at
    ''' SueldoDiario, and added to the SEPD counter.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        Dim mDLibres As Double
                        If .Item("20C").Capturado Then
                            .Item("20C").Total = .Item("20C").Cap1
                        Else
                            ' Extra days = days × 1.1666 − days. For example, 6 days give 0.9996,
                            ' which is 299.88 at SD 300. The result depends on p_20 having set
                            ' 20.Cap1.
                            mDLibres = .Item("20").Cap1 * 1.1666 - .Item("20").Cap1
                            .Item("20C").Cap1 = mDLibres
                            .Item("20C").Total = mDLibres * mTRABAJADOR.SueldoDiario
                            ' SEPD is incremented, so it accumulates with any other days already
                            ' counted there.
                            .Item("SEPD").Total += mDLibres
                        End If
                        .Item("PGR1").Total += .Item("20C").Total
                        .Item("20C").Exento = 0
                        .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                    End If 'VacacionSMD
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured premium is computed here. An uncaptured one is handed to the proportional,
    ''' anniversary or captured variant according to gPARAMS02.TipoPrimaVacacional ("P", "A" or
    ''' "C"). Any other value leaves the concept untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 days × SueldoDiario × f_pvaca percent. For example, 6 × 300 × 25 /
                        ' 100 = 450. If Cap1 is zero, Cap2 is used as the percentage. If both are
                        ' zero, Cap3 is taken as the amount.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                    ' The exempt cap is 15 times the GetSalarioMinimo_ value, for example 200 × 15
                    ' = 3000, so a premium of 450 is fully exempt.
                    Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                    If .Item("21").Total > (mEXENTO) And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mEXENTO
                        ' Above the cap, only the taxed excess is added to PGR1. In the else
                        ' branch, nothing is added to PGR1.
                        .Item("PGR1").Total += .Item("21").Total - mEXENTO
                        .Item("21").Total = .Item("21").Total
                        .Item("21").Exento = mEXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
#End Region
#End Region
End Class
