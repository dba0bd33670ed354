' Computes payroll concept amounts for one worker and period by reading and writing entries of the
' concepts collection, each keyed by a code string. Every routine follows one pattern. If the
' concept was captured, its entered values decide Total; otherwise a day count is taken from a
' counter entry and multiplied by the worker's daily wage. Exento is then zeroed and Gravado set
' to Total. Codes ending in R repeat the same logic against their own counters. Routines share
' state through counters such as DNOM and SEPD and the PGR1 accumulator, so the caller's call
' order decides what each one reads.
Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO
    Private OPERACION As String


    ''' <summary>
    ''' Sets concept 01 from either captured values or a day counter, then adds its Total to PGR1.
    ''' The modo argument matters only on the non-captured path: the vigencia wage lookup is taken
    ''' only when modo is "N" and the validity check passes. The period, annual, balance and
    ''' overtime arguments are not read here.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try


            '-----------------------------------------------------------------------------------
            With mTRABAJADOR
                With mPERIODO
                    ' Inside the nested With blocks, unqualified members resolve to the innermost
                    ' object, so every .Item here refers to mCONCEPTOS. The worker is reached only
                    ' through its explicit name.
                    With mCONCEPTOS

                        ' Captured path. Cap1 is read as a day count, Cap2 as a ready amount, and
                        ' Cap1 wins when both are set.
                        If .Item("01").Capturado = True Then
                            If .Item("01").Cap1 <> 0 Then
                                ' The entered days overwrite the DNOM counter, so later readers of
                                ' DNOM see the captured days rather than any earlier value.
                                .Item("DNOM").Total = .Item("01").Cap1

                                ' Example: Cap1 = 15 and SueldoDiario = 400 give Total = 6000, and
                                ' DNOM.Total becomes 15.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            ' Cap2 is taken as the amount itself, with no wage multiplication and
                            ' no update to DNOM.
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                ' A captured concept with both Cap1 and Cap2 at zero yields a zero
                                ' Total, not a derived one.
                                .Item("01").Total = 0

                            End If
                        Else
                            ' PagoVigencia picks the day source. "NO" uses DNOM, and any other
                            ' value, including an empty one, uses DVIG. Cap1 is overwritten, so
                            ' the days used are recorded on the concept.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DNOM").Total

                            Else


                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            ' The kardex is loaded before the validity check and the vigencia
                            ' lookup that follow, on every non-captured calculation.
                            mTRABAJADOR.LoadKardexBasico()
                            ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                            ' runs even when modo is not "N". The branch is taken only when both
                            ' sides are true.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then

                                Dim Status_SueldoVIG = mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' On this path Total is taken directly from the worker's
                                ' vig_sueldo_diario after the lookup call. Cap1 is not multiplied
                                ' in, so it serves only as the recorded day count.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Example: DNOM.Total = 7 with PagoVigencia "NO" and SueldoDiario
                                ' = 250 gives Cap1 = 7 and Total = 1750.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            End If

                        End If


                        ' No part of this concept is treated as exempt, so Gravado always equals
                        ' Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento


                        ' PGR1 is accumulated, not assigned. Each call adds this Total again, so
                        ' PGR1 must hold its prior sum and this routine must run once per
                        ' calculation.
                        .Item("PGR1").Total += .Item("01").Total



                    End With
                End With
            End With

        Catch ex As Exception
            ' The error is shown and passed on to the caller. Writes made before the failure
            ' stay in the collections.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            ' The other routines in this class only show the message, so the caller continues
            ' after their failures.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_01_Sueldo for concept 01R, using the DNOMR and DVIGR counters. It has no kardex or
    ''' vigencia-wage lookup, never adds to PGR1, and ignores modo.
    ''' </summary>
    Function p_01_R_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try
            '-----------------------------------------------------------------------------------
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Captured path. Cap1 takes precedence as days, then Cap2 as a fixed amount,
                    ' else zero.
                    If .Item("01R").Capturado = True Then
                        If .Item("01R").Cap1 <> 0 Then
                            ' The captured days replace DNOMR's Total, so later readers of that
                            ' counter get this value.
                            .Item("DNOMR").Total = .Item("01R").Cap1
                            .Item("01R").Total = mTRABAJADOR.SueldoDiario * .Item("01R").Cap1

                        ElseIf .Item("01R").Cap2 <> 0 Then
                            .Item("01R").Total = .Item("01R").Cap2
                        Else
                            .Item("01R").Total = 0

                        End If
                    Else
                        ' Same source choice as concept 01. "NO" reads DNOMR, and anything else
                        ' reads DVIGR.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01R").Cap1 = .Item("DNOMR").Total
                        Else
                            .Item("01R").Cap1 = .Item("DVIGR").Total
                        End If
                        ' The Total is always days times the daily wage here. Example: DVIGR.Total
                        ' = 10 and SueldoDiario = 300 give 3000.
                        .Item("01R").Total = mTRABAJADOR.SueldoDiario * .Item("01R").Cap1
                    End If
                    ' With Exento fixed at zero, Gravado equals Total.
                    .Item("01R").Exento = 0
                    .Item("01R").Gravado = .Item("01R").Total - .Item("01R").Exento

                End With
            End With
        Catch ex As Exception
            ' The error is only displayed and not rethrown. Writes already made to the collection
            ' remain.
            MessageBox.Show("p_01_R_Sueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 01A. A captured Cap1 is taken as an amount, not as days. Otherwise the DVIG
    ''' days times the daily wage plus concept 50's Cap1 is used, and the result is added to PGR1.
    ''' </summary>
    Function p_01A_AsimiladoSalario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------


            With mTRABAJADOR
                With mCONCEPTOS
                    ' Concept 50's Cap1 is read before the branch, but only the non-captured path
                    ' uses it.
                    Dim cargofder As Double = .Item("50").Cap1

                    ' When captured, Cap1 is the final amount. Cap2 is ignored and no counter is
                    ' updated.
                    If .Item("01A").Capturado = True Then

                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        ' DVIG is used regardless of PagoVigencia, unlike concept 01, which can
                        ' switch to DNOM.
                        .Item("01A").Cap1 = .Item("DVIG").Total
                        ' Example: DVIG.Total = 15, SueldoDiario = 200 and concept 50 Cap1 = 100
                        ' give Total = 15 × 200 + 100 = 3100.
                        .Item("01A").Total = mTRABAJADOR.SueldoDiario * .Item("01A").Cap1 + cargofder
                    End If

                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                    ' PGR1 accumulates, so each call adds 01A's Total once more.
                    .Item("PGR1").Total += .Item("01A").Total

                End With
            End With

        Catch ex As Exception
            ' The message is shown and the error is swallowed, so the caller cannot tell this
            ' routine failed.
            MessageBox.Show("p_01A_AsimiladoSalario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_01A_AsimiladoSalario for 01AR, using DVIGR and concept 50R. It does not touch
    ''' PGR1.
    ''' </summary>
    Function p_01A_R_AsimiladoSalario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '-----------------------------------------------------------------------------------


            With mTRABAJADOR
                With mCONCEPTOS
                    ' The extra amount from 50R's Cap1 applies only when 01AR is not captured.
                    Dim cargofder As Double = .Item("50R").Cap1

                    If .Item("01AR").Capturado = True Then

                        .Item("01AR").Total = .Item("01AR").Cap1
                    Else
                        .Item("01AR").Cap1 = .Item("DVIGR").Total
                        ' Example: DVIGR.Total = 10, SueldoDiario = 150 and 50R Cap1 = 0 give
                        ' 1500.
                        .Item("01AR").Total = mTRABAJADOR.SueldoDiario * .Item("01AR").Cap1 + cargofder
                    End If

                    .Item("01AR").Exento = 0
                    .Item("01AR").Gravado = .Item("01AR").Total - .Item("01AR").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_R_AsimiladoSalario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02 from captured days or amounts, or from the SEPD counter. When captured
    ''' days are given, it also updates DNOM and SEPD, which p_01_Sueldo can then read.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02")
                ' Captured values are tried in order: Cap1 as days, then Cap2, then Cap3 as
                ' amounts. The first non-zero one wins.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are added to DNOM, not assigned. If p_01_Sueldo runs
                        ' later with PagoVigencia "NO", its days include these.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1

                        ' SEPD's Total is overwritten with the captured days.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and Cap3 are used as ready amounts and leave DNOM and SEPD unchanged.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' With PagoVigencia "NO" the days come from SEPD's Cap1; any other value uses
                    ' SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1

                    Else

                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: SEPD.Total = 1 with PagoVigencia not "NO" and SueldoDiario = 400
                    ' give Cap1 = 1 and Total = 400.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Exento is zeroed, so Gravado equals Total on every path.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same logic as p_02_SeptimoDia for 02R, against DNOMR and SEPDR.
    ''' </summary>
    Function p_02_R_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02R")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The days are accumulated into DNOMR, so a second call with the same
                        ' capture adds them twice.
                        mCONCEPTOS.Item("DNOMR").Total += .Cap1

                        mCONCEPTOS.Item("SEPDR").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' "NO" reads SEPDR's Cap1; other values read SEPDR's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPDR").Cap1

                    Else

                        .Cap1 = mCONCEPTOS.Item("SEPDR").Total
                    End If

                    ' Example: Cap1 = 2 and SueldoDiario = 180 give Total = 360.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02R").Exento = 0
                mCONCEPTOS.Item("02R").Gravado = mCONCEPTOS.Item("02R").Total - mCONCEPTOS.Item("02R").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_R_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02A as a deduction. Days from a capture or from the DIASF counter are
    ''' multiplied by the daily wage and negated.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days replace DIASF's Total, keeping the counter in step
                        ' with the capture.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: Cap1 = 2 and SueldoDiario = 300 give Total = -600, and Gravado
                        ' becomes -600 too.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Captured Cap2 and Cap3 are stored as entered, without the sign change. A
                    ' deduction must therefore be entered as a negative amount.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The non-captured path does not consult PagoVigencia. It always takes DIASF's
                    ' Total and records it in Cap1.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                ' Exento is zero, so Gravado carries the same negative Total.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_02A_FaltaInjust for 02AR, using the DIASFR counter.
    ''' </summary>
    Function p_02A_R_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02AR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIASFR's Total is overwritten with the captured days.
                        mCONCEPTOS.Item("DIASFR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASFR").Total
                    ' Example: DIASFR.Total = 3 and SueldoDiario = 100 give Total = -300.
                    .Total = mCONCEPTOS.Item("DIASFR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_R_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02B as a negative amount from days in a capture or in the DINCAP counter,
    ''' using the same precedence as 02A.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days are written into DINCAP's Total.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' Example: DINCAP.Total = 4 and SueldoDiario = 250 give Total = -1000.
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_02B_IncapEG for 02BR against DINCAPR.
    ''' </summary>
    Function p_02B_R_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02BR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DINCAPR takes the captured day count.
                        mCONCEPTOS.Item("DINCAPR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAPR").Total
                    ' Zero days in DINCAPR give a Total of zero, since the product is zero.
                    .Total = mCONCEPTOS.Item("DINCAPR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_R_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02C as a negative amount from days in a capture or in the DIASM counter.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASM's Total.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: DIASM.Total = 7 and SueldoDiario = 200 give Total = -1400.
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_02C_IncapMaternidad for 02CR against DIASMR.
    ''' </summary>
    Function p_02C_R_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02CR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIASMR's Total is replaced by the captured days.
                        mCONCEPTOS.Item("DIASMR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASMR").Total
                    ' The day count is copied into Cap1 first, so Cap1 and the negative Total stay
                    ' consistent.
                    .Total = mCONCEPTOS.Item("DIASMR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_R_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02D as a negative amount from days in a capture or in the DIAST counter.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days are written into DIAST's Total.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' Example: DIAST.Total = 5 and SueldoDiario = 320 give Total = -1600.
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_02D_IncapRT for 02DR against DIASTR.
    ''' </summary>
    Function p_02D_R_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02DR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIASTR's Total takes the captured days.
                        mCONCEPTOS.Item("DIASTR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASTR").Total
                    ' Example: DIASTR.Total = 1 and SueldoDiario = 500 give Total = -500.
                    .Total = mCONCEPTOS.Item("DIASTR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_R_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02E as a negative amount from days in a capture or in the DIASO counter.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASO's Total.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    ' Example: DIASO.Total = 2 and SueldoDiario = 350 give Total = -700.
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_02E_PermisoSolidario for 02ER against DIASOR.
    ''' </summary>
    Function p_02E_R_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02ER")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIASOR's Total becomes the captured day count.
                        mCONCEPTOS.Item("DIASOR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASOR").Total
                    ' Example: DIASOR.Total = 3 and SueldoDiario = 120 give Total = -360.
                    .Total = mCONCEPTOS.Item("DIASOR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_R_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02F as a negative amount from days in a capture or in the DIASP counter.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days are written into DIASP's Total.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    ' Example: DIASP.Total = 1 and SueldoDiario = 410 give Total = -410.
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_02F_PermisoSSueldo for 02FR against DIASPR.
    ''' </summary>
    Function p_02F_R_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------------------------------------------------
            With mCONCEPTOS.Item("02FR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIASPR's Total is replaced by the captured days.
                        mCONCEPTOS.Item("DIASPR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASPR").Total
                    ' Example: DIASPR.Total = 2 and SueldoDiario = 260 give Total = -520.
                    .Total = mCONCEPTOS.Item("DIASPR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed. Values already written stay in the collection.
            MessageBox.Show("p_02F_R_PermisoSSueldo : " & ex.Message)
        End Try

    End Function


End Class
