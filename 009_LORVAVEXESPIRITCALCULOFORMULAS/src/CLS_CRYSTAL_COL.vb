' Works out a series of concepts, each method reading and writing items of the shared mCONCEPTOS
' collection by code. A concept marked Capturado takes its value from its own Cap fields. In many
' concepts Cap1 is a day count multiplied by mTRABAJADOR.SueldoDiario, and Cap2 or Cap3 is a ready
' amount. When a concept is not captured, its count is pulled from another item's Total, such as
' DIASF or DVIG, which must already be filled. Every method sets Exento to zero and Gravado to
' Total minus Exento, and some also add into PGR1 or write counters like DNOM, so the order of
' calls within one pass matters. None returns a value, and each shows any exception in a message
' box and carries on.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO
    Private OPERACION As String

    '///////////////////////////////////////////////////////////////////////////////
    '///////////////////////////////////////////////////////////////////////////////
    '///////////////////////////////////////////////////////////////////////////////
    '///////////////////////         PERCEPCIONES          /////////////////////////
    '///////////////////////////////////////////////////////////////////////////////
    '///////////////////////////////////////////////////////////////////////////////
    '///////////////////////////////////////////////////////////////////////////////

    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        ' An exception inside the block is shown with the method name and not rethrown, so later
        ' methods run on whatever values were set before the failure.
        Try

            With mTRABAJADOR
                With mPERIODO
                    ' The innermost With is the concept collection, so every unqualified .Item
                    ' below refers to mCONCEPTOS; the worker and the period are reached by their
                    ' full names.
                    With mCONCEPTOS
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned with = here, while p_02_SeptimoDia adds its
                                ' days to DNOM with +=. This method must therefore run first, or
                                ' this assignment wipes out the seventh-day days.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Cap1 is filled from DVIG on both non-captured paths, so it
                                ' records the days even when the vigencia path below does not use
                                ' them for the total.
                                .Item("01").Cap1 = .Item("DVIG").Total

                                ' Runs on every non-captured call, whatever modo is, and always
                                ' before the validity check.
                                mTRABAJADOR.LoadKardexBasico()

                                ' And does not short-circuit, so
                                ' GetValidaSueldosVigenciaMovimiento is called even when modo is
                                ' not "N". Only when both conditions hold does the vigencia result
                                ' replace the days times SueldoDiario product.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim) And modo = "N" Then

                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim)

                                    ' vig_sueldo_diario becomes the whole total with no
                                    ' multiplication by Cap1. Its value comes from the call just
                                    ' above on the same worker object.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If

                            End If

                        End If
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                        ' The += makes PGR1 a running sum across methods, so calling this method
                        ' twice in one pass counts concept 01 twice.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount itself rather than a day count. When not captured, the
    ''' whole SueldoMensual is used, with no proration by the period's days. The result goes into
    ''' PGR1 before the Exento/Gravado split, which changes nothing because Exento is zero.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If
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
    ''' Only a captured value changes Total. When the concept is not captured, the existing Total is
    ''' kept as it is and is still added into PGR1, so any earlier value carries through.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' When captured, Cap1 days times SueldoDiario is used, the days are added to DNOM and copied
    ''' to SEPD, and otherwise Cap2 and then Cap3 are taken as amounts. When not captured, SEPD
    ''' supplies the days. Example: SEPD Total 2 and SueldoDiario 250 give 500. Unlike p_01_Sueldo,
    ''' this method does not add its result to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Seventh-day days pile on top of the DNOM value already set in this pass
                        ' instead of replacing it.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' gPARAMS02 is shared settings. "NO" selects SEPD's own Cap1, and any other
                    ' value selects SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If


                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days give a negative total (days times SueldoDiario times -1) and are
    ''' written to the DIASF counter. Cap2 and Cap3 are taken as entered, with no sign change. When
    ''' not captured, DIASF's Total supplies the days, and they are copied into Cap1. Example: DIASF
    ''' 2 and SueldoDiario 300 give -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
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
    ''' Same shape as p_02A_FaltaInjust, with DINCAP as the day counter. A captured Cap1 overwrites
    ''' DINCAP, so any later reader of DINCAP in this pass sees the entered days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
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
                    ' Example: DINCAP 4 and SueldoDiario 250 give -1000.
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
    ''' Follows the same counter pattern with DIASM. A nonzero Cap1 wins over Cap2 and Cap3, and a
    ''' captured concept with all three at zero ends at zero.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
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
    ''' Follows the same counter pattern with DIAST as both the source of days when not captured and
    ''' the destination of Cap1 when captured.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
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
    ''' Follows the same counter pattern with DIASO. The day-based total is negative, while a Cap2
    ''' or Cap3 amount keeps the sign it was entered with.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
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
    ''' Follows the same counter pattern with DIASP. Example: 1 day at SueldoDiario 400 gives -400.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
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
    ''' Follows the same counter pattern with DIASR. Because a fractional Cap1 is multiplied
    ''' directly by SueldoDiario, it yields a proportional negative amount.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same counter pattern with DIASS. When not captured, the counter's days are
    ''' copied into Cap1 before the total is computed from them.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same counter pattern with DIASC, but the total stays positive. For example, 3 days at 300
    ''' give 900 rather than -900.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken as an amount, not as days; Cap2 and Cap3 are not looked at, and
    ''' DPXP is not updated. When not captured, DPXP's Total days are multiplied by SueldoDiario and
    ''' the result stays positive.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same counter pattern with DIASX and a negative day-based total. For example, 5 days at 200
    ''' give -1000.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check here: the first nonzero of Cap1, Cap2 and Cap3 becomes the
    ''' total. If all three are zero, Total is left unchanged, and that old value is still added to
    ''' PGR1. Example: Cap1 0 and Cap2 1200 give 1200.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the Cap1 count is multiplied by gPARAMS02.CuartosExtras, and Cap2 is added as
    ''' an extra amount. When not captured, CLS_CALCULO.CalculoCuartosExtras supplies the cost and
    ''' the count for the period's dates. Either result is added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt As New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dr As DataRow
                        Dim costo_total As Double = 0
                        Dim cantidad_total_dias As Integer = 0

                        ' Cleared first so that a lookup with no result ends at zero, instead of
                        ' carrying an earlier Total into PGR1.
                        .Item("04").Total = 0
                        If .Item("04").Capturado Then
                            'El costo lo traigo de parametros
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else
                            'Se obtiene el valor (costo) ya calculado, guardado en la tabla de movimientos
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            ' If the lookup returns Nothing, Cap1 keeps its prior value and Total
                            ' stays at the zero set above. With an empty table, both become zero
                            ' through the local defaults.
                            If dt IsNot Nothing Then
                                If dt.Rows.Count > 0 Then
                                    ' Only the first row is read, even if more rows come back.
                                    dr = dt.Rows(0)
                                    ' A DBNull column falls back to 0 before the conversion, so a
                                    ' row with missing values yields zero rather than an
                                    ' exception.
                                    costo_total = CType(IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0), Double)
                                    cantidad_total_dias = CType(IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0), Integer)
                                End If
                                .Item("04").Cap1 = cantidad_total_dias
                                .Item("04").Total = costo_total

                            End If
                        End If
                        ' Added after the Total is settled on both branches, so PGR1 receives
                        ' exactly this call's value.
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


End Class
