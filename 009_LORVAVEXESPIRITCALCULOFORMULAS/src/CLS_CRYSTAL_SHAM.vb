' Computes payroll concepts for one worker and one period by reading and writing entries of a
' shared concept collection, keyed by code strings such as "01", "02A" and "PGR1". Each method
' prefers a captured value (Capturado, with Cap1, then Cap2, then Cap3 tried in that order) and
' otherwise derives the value from a day counter kept in another concept entry, multiplied by
' SueldoDiario. Each method then sets Exento to zero and Gravado to the whole Total. Methods 01,
' 01A, 01B, 03 and 04 add their Total into PGR1 with +=, so PGR1 keeps a running sum, and calling
' a method again adds its amount again. p_01_Sueldo assigns DNOM and p_02_SeptimoDia adds to it,
' so the order of those two calls matters. The methods return Nothing and keep their results in
' the collection; errors are shown in a message box, and only p_01_Sueldo raises them again.
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO


    Private OPERACION As String 'BANDERA DE OPERACION



#Region "METODOS"

    ''' <summary>
    ''' Fills concept 01 from captured days or a captured amount, or else from the DVIG day count,
    ''' and adds the result to PGR1. Example: with captured Cap1 = 7 and SueldoDiario = 300,
    ''' DNOM.Total becomes 7 and 01.Total becomes 2100, and 2100 is added to PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) _
                          As Object
        ' Any error, including a missing concept key or a Nothing ClaveCompania, is shown
        ' in a message box and then raised again to the caller. Totals already changed keep
        ' their values.
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A captured Cap1 counts as days and takes precedence over Cap2, which
                        ' counts as an amount and is copied as is; when both are zero the Total is
                        ' 0.
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned here, not added to. Because p_02_SeptimoDia
                                ' adds to DNOM, it has to run after this method, or its days are
                                ' overwritten.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' When DVIG is captured, its Total is used as the day count. With
                            ' DVIG.Total 15 and SueldoDiario 300, Cap1 becomes 15 and Total
                            ' becomes 4500.
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' When DVIG is not captured, Cap1 still takes DVIG.Total. That
                                ' value is used only when the check below fails.
                                .Item("01").Cap1 = .Item("DVIG").Total
                                mTRABAJADOR.LoadKardexBasico()

                                ' The vigencia path requires both that the validation returns True
                                ' and that modo is "N". Because And does not short-circuit, the
                                ' validation call runs even when modo is something else.
                                If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True) And (modo = "N") Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' On this path the Total is vig_sueldo_diario, as it stands
                                    ' after the call on the line above, rather than days times
                                    ' SueldoDiario.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If
                            End If
                        End If
                        ' Exento is fixed at zero, so Gravado always equals Total. For a Total of
                        ' 2100, Gravado is 2100.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' PGR1 is not reset in this method, so every call adds 01's Total to
                        ' whatever PGR1 already holds.
                        .Item("PGR1").Total += .Item("01").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            ' Throw without an argument raises the same exception again with its original stack,
            ' after the user has seen the message.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as the amount; otherwise the Total is the worker's SueldoMensual.
    ''' For example, SueldoMensual 12000 gives 01A.Total 12000, and that amount is added to PGR1.
    ''' Errors are only shown and not raised again, so the caller goes on with whatever values were
    ''' already written.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If

                    ' Only Total feeds PGR1, so adding it before Exento and Gravado are set does
                    ' not change the sum.
                    .Item("PGR1").Total += .Item("01A").Total
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the Total. When 01B is not captured, the entry keeps whatever
    ''' Total it already holds, and that value is still added to PGR1 and copied into Gravado.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS

                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 counts as days and gives Cap1 times SueldoDiario; a captured Cap2 or Cap3 is
    ''' an amount copied as is. The Total is not added to PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The days are added to the DNOM that p_01_Sueldo assigned; SEPD.Total is
                        ' overwritten with the same count.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' When not captured, the day count comes from SEPD: from its Cap1 when the
                    ' global PagoVigencia is exactly "NO", and from its Total for any other value.
                    ' With SEPD.Total 1 and SueldoDiario 300, the result is Cap1 1 and Total 300.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' mCONCEPTOS("02") looks up the same entry that the With block holds, so these
                ' lines set Exento and Gravado on that entry.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day counts become a negative Total, while a captured Cap2 or Cap3 amount keeps the sign it
    ''' was entered with. A captured Cap1 of 2 at SueldoDiario 300 writes 2 to DIASF.Total and -600
    ''' to the Total.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days come from DIASF.Total and the Total is that
                    ' count times SueldoDiario, negated. For example, 3 days at 300 gives -900.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1

                    Else
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-first rule as 02A, using DINCAP as its day counter. Captured days
    ''' are written back to DINCAP.Total; otherwise DINCAP.Total is read into Cap1, and the Total is
    ''' days times SueldoDiario, negated.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02B")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With DINCAP.Total 4 and SueldoDiario 250, Cap1 becomes 4 and Total becomes
                    ' -1000.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with DIASM as the day counter: captured days are stored in DIASM,
    ''' days become a negative Total, and a Cap2 or Cap3 amount is copied unchanged.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02C")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with DIAST as the day counter. Note that a captured Cap1 of 0 falls
    ''' through to Cap2 and then Cap3 before the Total ends as 0.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with DIASO as the day counter: the count either comes from a
    ''' captured Cap1 or is read back from DIASO.Total, and the Total is days times SueldoDiario,
    ''' negated.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02E")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with DIASP as the day counter; for example, 2 days at 300 gives
    ''' -600.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02F")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with DIASR as the counter. Cap1 and DIASR are multiplied by
    ''' SueldoDiario just as day counts are in the other concepts.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02G")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with DIASS as the day counter, giving a negative Total for counted
    ''' days and an as-entered Total for Cap2 or Cap3.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02H")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-first pattern with DIASC as the day counter, but the day-based
    ''' Total is positive. A Cap2 or Cap3 amount is copied unchanged.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                          As Object
        Try


            With mCONCEPTOS("02I")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days go to DIASC and are paid, as the counted ones are.
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    ' When not captured, the total is positive (days times SueldoDiario), as a
                    ' captured day count in Cap1 gives.
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other day concepts, a captured Cap1 here is taken as an amount rather than days,
    ''' Cap2 and Cap3 are not read, and DPXP is not written. When not captured, the Total is
    ''' DPXP.Total days times SueldoDiario and stays positive; for example, 5 days at 300 gives
    ''' 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                  As Object
        Try


            With mCONCEPTOS("02P")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1)


                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same negative day pattern with DIASX as the counter: captured days are stored in
    ''' DIASX, and uncaptured days are read from it.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
             As Object
        Try


            With mCONCEPTOS("02J")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With DIASX.Total 6 and SueldoDiario 300, Cap1 becomes 6 and Total becomes
                    ' -1800.
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capturado is not checked here. The first non-zero value among Cap1, Cap2 and Cap3 becomes
    ''' the Total, so Cap1 0 and Cap2 1500 give 1500. When all three are zero, the Total keeps its
    ''' previous value, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                           As Object
        Try

            With mCONCEPTOS("03")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If

                mCONCEPTOS("PGR1").Total += .Total

                mCONCEPTOS("03").Exento = 0
                mCONCEPTOS("03").Gravado = mCONCEPTOS("03").Total - mCONCEPTOS("03").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters: a captured Cap1 count is multiplied by gPARAMS02.CuartosExtras and Cap2 is
    ''' added as an amount; otherwise the values are taken from the first row that
    ''' CLS_CALCULO.CalculoCuartosExtras returns.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Dim dt As DataTable = New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim row As DataRow
                        Dim dbl_Total As Double = 0
                        Dim int_Cuartos As Integer = 0

                        ' The Total is reset first, so it ends at 0 when the lookup returns
                        ' Nothing and nothing else sets it.
                        .Item("04").Total = 0

                        If .Item("04").Capturado Then
                            ' With Cap1 3, gPARAMS02.CuartosExtras 50 and Cap2 20, the Total is 3
                            ' * 50 + 20 = 170.
                            .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras) + (.Item("04").Cap2)
                        Else
                            ' The query receives the trimmed company and worker keys, the period's
                            ' start and end dates, the CuartosExtras parameter and the
                            ' upper-cased, trimmed ClaveFormulario.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim,
                                                          mTRABAJADOR.Clave.Trim,
                                                          mPERIODO.FechaInicial,
                                                          mPERIODO.FechaFinal,
                                                           gPARAMS02.CuartosExtras,
                                                          gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If dt IsNot Nothing Then
                                If dt.Rows.Count > 0 Then

                                    ' Only the first row is read, and any further rows are
                                    ' ignored.
                                    row = dt.Rows(0)
                                    ' A DBNull in COSTO_TOTAL or TOTAL_CUARTOS becomes 0. IIf
                                    ' evaluates both of its arms, which causes no harm here
                                    ' because reading a column does not fail on DBNull.
                                    dbl_Total = IIf(IsDBNull(row("COSTO_TOTAL")) = False, row("COSTO_TOTAL"), 0)
                                    int_Cuartos = IIf(IsDBNull(row("TOTAL_CUARTOS")) = False, row("TOTAL_CUARTOS"), 0)

                                End If

                                ' An empty table leaves both locals at 0, so Cap1 and Total become
                                ' 0. When the table is Nothing, these lines are skipped and Cap1
                                ' keeps its earlier value.
                                .Item("04").Cap1 = int_Cuartos
                                .Item("04").Total = dbl_Total
                            End If
                        End If

                        ' The Total from either path, including 0 after the reset, is added to
                        ' PGR1.
                        .Item("PGR1").Total += .Item("04").Total
                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
