' Works out the amounts of payroll concepts for one worker in one period by writing Total, Cap1,
' Exento and Gravado on entries of a concept collection keyed by code strings. Most functions
' share one pattern: a captured concept takes its value from Cap1, Cap2 or Cap3 in that order of
' priority. Otherwise a quantity is read from a companion counter entry such as DVIG, SEPD or
' DIASF and multiplied by the worker's SueldoDiario. The functions for 01, 01A, 01B, 03 and 04 add
' their total into PGR1 with +=, so calling any of them twice in one run counts that amount twice.
' Errors are shown in a message box, and only p_01_Sueldo passes them on.
Imports System.Windows.Forms
Imports Espirit_NORBERIA

Partial Public Class CLS_LORROREN : Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Picks the total from one of four sources. A captured Cap1 is a day count, multiplied by
    ''' SueldoDiario and also assigned to DNOM. A captured Cap2 is a finished amount. Without
    ''' capture, the days come from DVIG, unless a salary movement in the period replaces the total.
    ''' For example, Cap1 = 15 and SueldoDiario = 300 give a Total of 4500 and a DNOM of 15.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A capture with both Cap1 and Cap2 at zero falls through to a Total of 0
                    ' instead of using DVIG.
                    If .Item("01").Capturado Then
                        If CDbl(CDbl(.Item("01").Cap1)) <> 0 Then
                            ' DNOM is assigned here, while p_02_SeptimoDia adds to it with +=, so
                            ' this function has to run first or the seventh-day count is wiped
                            ' out.
                            .Item("DNOM").Total = CDbl(CDbl(.Item("01").Cap1))
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * CDbl(.Item("01").Cap1)
                        ElseIf CDbl(CDbl(.Item("01").Cap2)) <> 0 Then
                            .Item("01").Total = CDbl(CDbl(.Item("01").Cap2))
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' A captured DVIG supplies the day count, and the salary movement lookup
                        ' below is skipped entirely.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' The basic kardex is loaded before the movement check, which reads
                            ' movement data for the company and payroll type.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Because this uses And rather than AndAlso, the movement check runs
                            ' even when modo is not "N". Its result is used only in mode "N".
                            If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True) And (modo = "N") Then                                      'OBTIENE SI EXISTE en Kardex movimiento de sueldos en el periodo de quincenaal que se esta procesando
                                ' The worker is passed both as the target and as the argument. The
                                ' total below is read only after this call.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)

                                ' In this branch the total is vig_sueldo_diario as a whole amount.
                                ' It is not multiplied by the DVIG day count that was just stored
                                ' in Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' With Exento at zero, Gravado always equals Total for this concept.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' The salary total is accumulated into PGR1 only after every branch has set
                    ' it, including a zero total.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch Ex As Exception
            ' Errors are shown and then passed on to the caller. Totals keep whatever was set
            ' before the failure, and the function returns Nothing when it completes.
            MessageBox.Show("p_01_SUELDO_ : " & Ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as an amount, not as days. Without capture, the worker's whole
    ''' SueldoMensual is used, whatever the period length. Unlike p_01_Sueldo, any error is shown
    ''' and then swallowed, so the caller carries on with partly set totals.
    ''' </summary>
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' PGR1 receives the total before Exento and Gravado are set. The order does not
                ' matter, because only Total is added.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured concept has its Total set. Without capture, Total keeps whatever value it
    ''' already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' The amount is accumulated into PGR1 on every call, whether or not the concept
                ' was captured.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is a day count: it is paid at SueldoDiario, added to DNOM and stored as
    ''' SEPD. Without capture, the day count comes from SEPD. For example, an SEPD of 2 at 300 per
    ''' day gives 600. This concept is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM grows by the seventh days on top of the worked days that
                        ' p_01_Sueldo assigned, so the order of the two calls matters.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD is overwritten, not added to, so a later call without capture on
                        ' the same collection reads this captured count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The PagoVigencia setting chooses which SEPD field holds the days. Any value
                    ' other than "NO" uses SEPD.Total.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' The day count is saved in Cap1 first, so the stored quantity and the
                    ' computed total always agree in this branch.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With

        Catch Ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DIASF at SueldoDiario, so the total is negative. For example, 2
    ''' days at 300 give -600. Captured Cap2 or Cap3 amounts are used as entered, with no sign
    ''' change.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        'SE CAMBIA MULTIPLICAR POR MENOS UNO 31/12/2012
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, Cap1 mirrors DIASF so that the quantity shown matches the
                    ' deduction.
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
        Catch Ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DINCAP at SueldoDiario, giving a negative total. A captured Cap1
    ''' replaces DINCAP, and a captured Cap2 or Cap3 is taken as a signed amount exactly as entered.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The day count is copied into Cap1 before the total is computed, so both come
                    ' from the same DINCAP value.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DIASM at SueldoDiario. For example, 7 days at 250 give -1750. A
    ''' captured Cap1 overwrites DIASM, and a captured Cap2 or Cap3 is used unchanged.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DIAST at SueldoDiario, giving a negative total. Capture follows the
    ''' same Cap1, Cap2, Cap3 priority, and only Cap1 writes back to DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DIASO at SueldoDiario. A captured Cap1 both sets DIASO and computes
    ''' the negative total, while Cap2 or Cap3 are taken as signed amounts.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DIASP at SueldoDiario, giving a negative total. A captured Cap1
    ''' overwrites DIASP, so later readers of DIASP see the captured days.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The value in DIASR is treated as a count of whole days and deducted at SueldoDiario. For
    ''' example, 1.5 at 300 gives -450. A captured Cap1 overwrites DIASR.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02G_Retardos : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the days held in DIASS at SueldoDiario, giving a negative total. A captured Cap1
    ''' replaces DIASS, and a captured Cap2 or Cap3 is used as the final amount.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & Ex.Message)
        End Try

    End Function

    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Captured days in Cap1 are paid positive, as the days counted in DIASC are.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, DIASC supplies the day count. For example, 3 days at 200
                    ' give +600.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other day-based concepts, a captured Cap1 here is an amount, not days, and Cap2
    ''' and Cap3 are ignored. Without capture, the days held in DPXP are paid at SueldoDiario as a
    ''' positive total, and DPXP is never written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the days held in DIASX at SueldoDiario, giving a negative total. A captured Cap1
    ''' sets DIASX, and a captured Cap2 or Cap3 is used as entered.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If CDbl(CDbl(.Cap1)) <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf CDbl(CDbl(.Cap2)) <> 0 Then
                        .Total = .Cap2
                    ElseIf CDbl(CDbl(.Cap3)) <> 0 Then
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
        Catch Ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked. The first nonzero value among Cap1, Cap2 and Cap3 becomes the
    ''' total. If all three are zero, Total keeps its previous value, and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' The total is accumulated into PGR1 whichever branch was taken.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The total is reset to zero first. A captured concept then pays Cap1 units at the
    ''' CuartosExtras rate plus Cap2 as an extra amount: for example, 3 × 50 + 20 = 170. Otherwise
    ''' the cost and count come from a table returned by CLS_CALCULO.CalculoCuartosExtras for the
    ''' period's dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DATOS As New DataTable
        Dim ROWS As DataRow
        Dim _COSTO_TOTAL As Double = 0
        ' TOTAL_CUARTOS is converted to an Integer when it is stored here, so a fractional count
        ' would be rounded.
        Dim _COSTO_CUARTOS As Integer = 0

        Try
            With mCONCEPTOS
                ' This reset means a result of Nothing from the calculation leaves a Total of zero
                ' instead of the previous run's amount.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    .Item("04").Total = .Item("04").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The company and worker keys are trimmed, and the form key is upper-cased and
                    ' trimmed, before the query.
                    DATOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, _
                                                 LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras, _
                                                 LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    If Not DATOS Is Nothing Then
                        If DATOS.Rows.Count > 0 Then
                            ' Only the first row is read. Any further rows returned are ignored.
                            ROWS = DATOS.Rows(0)
                            ' A DBNull cost or count becomes zero, so a row with empty columns
                            ' yields a Total of zero.
                            _COSTO_TOTAL = IIf(Not IsDBNull(ROWS("COSTO_TOTAL")), ROWS("COSTO_TOTAL"), 0)
                            _COSTO_CUARTOS = IIf(Not IsDBNull(ROWS("TOTAL_CUARTOS")), ROWS("TOTAL_CUARTOS"), 0)
                        End If
                        ' Cap1 and Total are written even when the table has no rows, which sets
                        ' both to zero. When the result is Nothing, Cap1 keeps its earlier value.
                        .Item("04").Cap1 = _COSTO_CUARTOS
                        .Item("04").Total = _COSTO_TOTAL
                    End If
                End If
                ' PGR1 receives this total in both the captured and the calculated case, including
                ' a zero total.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & Ex.Message)
        End Try

    End Function

End Class
