' Payroll formulas that each fill one concept of a shared concept collection (keyed by codes such
' as "01", "02A" or "PGR1") for one worker and period, usually from SueldoDiario. Each method
' reads values typed in (Cap1, Cap2, Cap3) when Capturado is true; otherwise it derives them from
' companion day-count items or from gPARAMS02 settings. It then sets Exento to zero, so Gravado
' equals Total, and several methods add their Total into "PGR1". Call order matters, because items
' such as "DNOM" are written by one method and read or added to by another. An exception inside a
' method is shown in a MessageBox and is not rethrown, so later formulas still run.
Option Explicit On
Imports LORVAVEX.ESPIRIT, LORVAVEX.ESPIRIT.procesos, LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO
    Private OPERACION As String

    ''' <summary>
    ''' Fills "01". If captured, a nonzero Cap1 is a day count that is also copied into DNOM, and a
    ''' nonzero Cap2 is a ready amount. If not captured, the days come from DNOM or DVIG. Total then
    ''' comes either from the worker's vig_sueldo_diario or from days times SueldoDiario. Example:
    ''' Cap1 = 7 and SueldoDiario = 300 give DNOM.Total = 7 and Total = 2100.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        ' With blocks nest, and the inner one wins, so bare .Item refers to mCONCEPTOS and worker
        ' members are reached through mTRABAJADOR explicitly.
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("01").Capturado = True Then
                        If (.Item("01").Cap1) <> 0 Then
                            ' DNOM is overwritten here, not added to. p_02_SeptimoDia later adds
                            ' its own days with +=, so it must run after this for both counts to
                            ' remain in DNOM.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf (.Item("01").Cap2) <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            ' With Cap1 and Cap2 both zero, Total is cleared, so an older value
                            ' does not reach PGR1.
                            .Item("01").Total = 0
                        End If
                    Else

                        ' Only the exact value "NO" selects the DNOM count; any other value, empty
                        ' included, takes the count from DVIG.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DNOM").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If


                        ' Runs on every non-captured path, before the vigencia check below,
                        ' whatever the value of modo.
                        mTRABAJADOR.LoadKardexBasico()
                        ' The operator is And, not AndAlso, so GetValidaSueldosVigenciaMovimiento
                        ' is called even when modo is not "N". Its result matters only in that
                        ' mode.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then

                            ' The worker is passed to its own method together with the trimmed
                            ' payroll type; the amount is then read back from vig_sueldo_diario.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            ' In this branch, Cap1 set above is not multiplied in; Total is the
                            ' vig_sueldo_diario value itself.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else


                            ' Example: DNOM.Total = 15 gives Cap1 = 15, and with SueldoDiario =
                            ' 300 the Total is 4500.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' Because of +=, running this method twice for one worker adds the "01" Total
                    ' into PGR1 twice.
                    .Item("PGR1").Total += .Item("01").Total
                Catch ex As Exception
                    ' A missing key or a failed call lands here. Steps after the failure,
                    ' including the PGR1 addition, are skipped, and the method returns without
                    ' raising.
                    MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Fills "02". A captured nonzero Cap1 is days times SueldoDiario, and those days are also
    ''' added to DNOM and stored in SEPD. A nonzero Cap2 or Cap3 is taken as the amount. If not
    ''' captured, the days come from SEPD (Cap1 or Total, chosen by PagoVigencia). Unlike "01", the
    ''' Total is not added to PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' Inside this block, bare members belong to item "02"; other items are reached
                    ' through mCONCEPTOS.
                    With .Item("02")
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                                ' Example: p_01 captured 6 days into DNOM; Cap1 = 1 here raises
                                ' DNOM to 7, and with SueldoDiario = 300 the Total is 300.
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
                            ' Same switch as in p_01: the value "NO" reads SEPD.Cap1; anything
                            ' else reads SEPD.Total.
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
                    MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Deduction pattern, which the following methods repeat with their own companion item. A
    ''' captured nonzero Cap1 is a day count: it is stored in DIASF, and Total is minus days times
    ''' SueldoDiario. Cap2 or Cap3 is used as entered, without the sign flip. When not captured, the
    ''' days are read back from DIASF. Example: 2 days at 300 give a Total of -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02A")
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                mCONCEPTOS.Item("DIASF").Total = .Cap1
                                ' The factor -1 makes the amount negative, while Gravado below
                                ' still equals Total.
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' Cap1 is refreshed from DIASF, so the item shows the day count that
                            ' the amount was built from.
                            .Cap1 = mCONCEPTOS.Item("DIASF").Total
                            .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                Catch ex As Exception
                    MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DINCAP as the companion day count.
    ''' Example: DINCAP.Total = 3 and SueldoDiario = 250 give Cap1 = 3 and Total = -750.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02B")
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                mCONCEPTOS.Item("DINCAP").Total = .Cap1
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                            ' Captured amounts in Cap2 and Cap3 keep their entered sign and leave
                            ' DINCAP unchanged.
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                            .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                Catch ex As Exception
                    MessageBox.Show("p_02B_IncapEG : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIASM holding the day count. A captured Cap1 is written into
    ''' DIASM; otherwise DIASM supplies Cap1 and the negative Total.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02C")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIAST as the companion day count; a nonzero Cap1 takes priority
    ''' over Cap2 and Cap3.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02D")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02D_IncapRT : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIASO as the companion day count. Example: 1 day at 400 gives
    ''' -400.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02E")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIASP as the companion day count. If every captured field is
    ''' zero, Total is set to zero.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02F")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern, keyed to DIASR. Cap1 is treated as whole days times SueldoDiario, so
    ''' a fraction such as 0.5 gives half of SueldoDiario, negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02G")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02G_Retardos : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIASS as the companion day count that is written on capture and
    ''' read otherwise.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02H")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02H_Suspendido : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same shape as the deductions, with DIASC as the day count, but without the -1 factor, so the
    ''' amount is positive. Example: 2 days at 300 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02I")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Captured: Cap1 is taken as the amount itself, not as days, and Cap2 and Cap3 are ignored;
    ''' DPXP is not written. Not captured: DPXP days times SueldoDiario give a positive amount.
    ''' Example: DPXP.Total = 5 at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02P")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Same deduction pattern, with DIASX as the companion day count; the resulting Total is
    ''' negative.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("02J")
                        If .Capturado = True Then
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
                    MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' No Capturado check. The first nonzero of Cap1, Cap2 and Cap3 becomes Total. If all three are
    ''' zero, Total keeps whatever value it already held, and that value is still added to PGR1.
    ''' Example: Cap1 = 0 and Cap2 = 500 give 500.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try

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
                Catch ex As Exception
                    MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is multiplied by gPARAMS02.CuartosExtras, and Cap2 is then
    ''' added on. Example: Cap1 = 3, CuartosExtras = 50 and Cap2 = 20 give 170. If Cap1 is zero,
    ''' Cap2 is added to the existing Total, so repeated runs build it up.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("04").Capturado Then
                        If .Item("04").Cap1 <> 0 Then
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        End If
                        .Item("04").Total += .Item("04").Cap2
                    End If
                    ' Even when not captured, the current Total, possibly from earlier, is added
                    ' into PGR1.
                    .Item("PGR1").Total += .Item("04").Total
                    .Item("04").Exento = 0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                Catch ex As Exception
                    MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Derives pending days into DPEND and pays them through "05" as days times SueldoDiario.
    ''' Captured: a nonzero Cap1 is the day count. Otherwise the days are counted only when there
    ''' was no prior-period pay, the last movement was "A" or "R", and its date lies within the
    ''' previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' DPEND is reset so a stale count does not survive. Item "05" is not reset, so
                    ' if no branch assigns it, its previous Total reaches PGR1.
                    .Item("DPEND").Total = 0

                    If .Item("DPEND").Capturado = True Then
                        If .Item("DPEND").Cap1 <> 0 Then
                            .Item("DPEND").Total = .Item("DPEND").Cap1
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' to the start of the current period. Example: a movement five days
                            ' before FechaInicial gives 5, and at 300 per day "05" is 1500.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    End If

                    .Item("PGR1").Total += .Item("05").Total
                    .Item("05").Exento = 0
                    .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                Catch ex As Exception
                    MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as p_03_Comisiones over Cap1, Cap2 and Cap3. With all three at zero,
    ''' the earlier Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("06").Cap1 <> 0 Then
                        .Item("06").Total = .Item("06").Cap1
                    ElseIf .Item("06").Cap2 <> 0 Then
                        .Item("06").Total = .Item("06").Cap2
                    ElseIf .Item("06").Cap3 <> 0 Then
                        .Item("06").Total = .Item("06").Cap3
                    End If
                    .Item("PGR1").Total += .Item("06").Total
                    .Item("06").Exento = 0
                    .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
                Catch ex As Exception
                    MessageBox.Show("p_06_DESTAJOS_() : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' When captured, Cap1 counts days at SueldoDiario and Cap2 is a flat amount added on. Example:
    ''' Cap1 = 2, SueldoDiario = 300 and Cap2 = 100 give 700. When not captured, the existing Total
    ''' is summed into PGR1 unchanged.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("07").Capturado = True Then
                        .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                    End If
                    .Item("PGR1").Total += .Item("07").Total
                    .Item("07").Exento = 0
                    .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
                Catch ex As Exception
                    MessageBox.Show("p_07_NivelacionPuesto_() : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' When captured, each Cap1 unit is worth two days of SueldoDiario, plus Cap2. Example: Cap1 =
    ''' 1, SueldoDiario = 300 and Cap2 = 0 give 600. Otherwise the prior Total is kept and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("08").Capturado = True Then
                        .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                    End If
                    .Item("PGR1").Total += .Item("08").Total
                    .Item("08").Exento = 0
                    .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
                Catch ex As Exception
                    MessageBox.Show("p_08_DescDespensa_() : " + ex.Message)
                End Try
            End With
        End With
    End Function


End Class
