' Computes payroll concept amounts for one worker and one period. Each method works on one concept
' entry in mCONCEPTOS, which is looked up by key. Captured values (Capturado, Cap1 to Cap3) take
' precedence. Otherwise the method falls back to day counts held in auxiliary concepts (DVIG,
' SEPD, DIASF, DINCAP and others) or to worker data. Every method ends by setting Exento to 0 and
' Gravado to the full Total. None returns a value, so results exist only as changes to the shared
' concept objects. Some methods write day counts into the auxiliary concepts that others read, and
' several only ever add to PGR1, so the order and number of calls decide the final figures.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.PERIODO
Imports ESPIRIT.CONSTANTES

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Produces the salary total in concept "01". There are three sources, checked in order: the
    ''' captured entry, the captured DVIG day count, or the DVIG total combined with the worker's
    ''' salary-history check. Any exception is shown in a message box, and the concepts already
    ''' assigned before the failure keep their new values.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 and Cap2 are compared against Nothing, so a value-typed zero counts as
                    ' "not entered" and falls through to the next option.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> Nothing Then
                            ' DNOM is overwritten here, while p_02_SeptimoDia adds to it. If this
                            ' runs after that method with captured days, that method's
                            ' contribution is lost.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' Captured days times daily salary: for example, 7 days at 300 gives a
                            ' Total of 2100.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> Nothing Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    ' When "01" itself was not captured but DVIG was, DVIG's total becomes the day
                    ' count used for pay.
                    ElseIf .Item("DVIG").Capturado Then

                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                    Else
                        ' Cap1 is filled from DVIG even when nothing was captured, so "01" always
                        ' records the days it was computed from.
                        .Item("01").Cap1 = .Item("DVIG").Total

                        ' The basic kardex is loaded before the validation call below, which reads
                        ' the worker's salary data.
                        mTRABAJADOR.LoadKardexBasico()
                        ' "And" does not short-circuit, so the validation call runs even when modo
                        ' is not "N". The history-based path is taken only when both conditions
                        ' hold.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.tipoNomina.ToString.Trim) And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.tipoNomina.ToString.Trim)
                            ' The amount computed from salary history is used directly as the
                            ' total and is not multiplied by Cap1.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If


                    End If

                    ' Salary is treated as fully taxable: with Exento at 0, Gravado equals Total,
                    ' so 2100 total gives 2100 taxable.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is only added to. Running this method twice on the same collection adds
                    ' the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fees amount for concept "01A": the captured Cap1 amount if present, otherwise the worker's
    ''' monthly salary. The result is added to PGR1.
    ''' </summary>
    Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Here Cap1 is an amount, not a day count, so it is copied to Total without
                ' multiplying by the daily salary.
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' Without a capture, the full SueldoMensual is used whatever the period
                    ' length.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' PGR1 is accumulated before Exento and Gravado are set; the order has no effect
                ' because PGR1 uses Total only.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "01B" is only assigned a Total when captured; otherwise its existing Total is kept
    ''' and only the tax split is recomputed from it.
    ''' </summary>
    Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' As with "01A", Cap1 is an amount copied straight into Total.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1

                End If
                .Item("01B").Exento = 0

                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

#Region "7MO DIA / DOMINGO"

    ''' <summary>
    ''' Seventh-day pay in concept "02". A captured day count is multiplied by the daily salary and
    ''' recorded in DNOM and SEPD. Captured amounts in Cap2 or Cap3 are used as they stand. Without
    ''' a capture, the days come from SEPD.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    ' The first non-zero capture field wins: Cap1 as days, then Cap2 or Cap3 as a
                    ' fixed amount.
                    If .Cap1 <> Nothing Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM grows by the captured days, so it can carry days from other
                        ' concepts. For example, 6 from salary plus 1 here gives 7.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        ' SEPD receives the captured days, so the SEPD total later reflects what
                        ' was entered here.
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The flag is compared as the exact string "NO". With that value, days come
                    ' from SEPD's captured Cap1; any other value, including a different case, uses
                    ' SEPD's computed Total.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    ' For example, 1 day at a daily salary of 300 gives a Total of 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Deduction for unexcused absences in concept "02A". Captured days are mirrored into DIASF and
    ''' turned into a negative amount. Without a capture, the DIASF total is used as the day count.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then
                    ' Only Cap1 is treated as days. Cap2 and Cap3 are taken as signed amounts, so
                    ' their sign is whatever was entered.
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' For example, 2 days at 300 gives a Total of -600, so Gravado is also
                        ' -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is filled from DIASF so the concept shows the days it was computed
                    ' from. The threshold test below produces the same amount on either side.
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
    ''' Deduction in concept "02B" that follows the same pattern, with DINCAP as the day store.
    ''' Captured Cap1 days are written to DINCAP; otherwise DINCAP's total drives the amount. In
    ''' both cases days times daily salary is negated, for example 3 days at 300 giving -900.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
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
    ''' Deduction in concept "02C" that follows the same pattern, with DIASM as the day store.
    ''' Captured Cap1 days are written to DIASM; otherwise DIASM's total is used. Days times daily
    ''' salary is negated, and Cap2 or Cap3 amounts are taken as entered.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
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
    ''' Deduction in concept "02D" with DIAST as the day store. Captured days go to DIAST; otherwise
    ''' DIAST's total becomes Cap1. The total is minus days times daily salary: for example, 4 days
    ''' at 250 gives -1000.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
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
    ''' Deduction in concept "02E" with DIASO as the day store. A captured Cap1 is copied to DIASO;
    ''' otherwise DIASO supplies the days. Days times daily salary is negated, and the whole amount
    ''' is reported as taxable.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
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
    ''' Deduction in concept "02F" with DIASP as the day store. The same capture-then-fallback logic
    ''' applies, and the result is a negative day-based amount.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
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
    ''' Deduction in concept "02G" with DIASR as the day store. The day count, captured or taken
    ''' from DIASR, times the daily salary is negated: for example, 1 day at 300 gives -300.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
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
    ''' Deduction in concept "02H" with DIASS as the day store. Captured days update DIASS;
    ''' otherwise DIASS's total is copied into Cap1 and priced at the daily salary with a negative
    ''' sign.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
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
    ''' Concept "02I" with DIASC as the day store. Captured Cap1 days give a negative amount. The
    ''' non-captured branch multiplies the DIASC days by the daily salary without negating, so 2
    ''' days at 300 gives +600.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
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
    ''' Concept "02P". A captured Cap1 is used as the total amount directly, and there is no Cap2 or
    ''' Cap3 option. Without a capture, the DPXP total times the daily salary gives a positive
    ''' amount.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        .Total = .Cap1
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
    ''' Deduction in concept "02J" with DIASX as the day store. The same pattern applies: captured
    ''' days are mirrored to DIASX, otherwise DIASX supplies them, and the amount is negated.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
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
    ''' Commissions in concept "03". The total comes from the first non-zero capture field, with all
    ''' three fields treated as amounts. The total is then added to PGR1.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Capturado is not checked here, and when all three fields are zero or empty, the
                ' existing Total is left unchanged.
                If .Item("03").Cap1 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 grows by whatever Total holds, including a Total left unchanged from before
                ' the call.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

#Region "CUARTOS EXTRAS"

    ''' <summary>
    ''' Extra-rooms pay in concept "04". It comes either from a captured room count priced at the
    ''' configured rate or from the CalculoCuartosExtras query for the period. The result is added
    ''' to PGR1.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim row As DataRow
                        Dim costo As Double = 0
                        Dim cuartos As Integer = 0
                        ' Total is reset first, so when the query returns no table, the concept
                        ' ends at 0 instead of keeping an older value.
                        mCONCEPTOS("04").Total = 0
                        If mCONCEPTOS("04").Capturado Then
                            ' Captured rooms times the configured unit price, plus Cap2 as an
                            ' extra amount: for example, 3 rooms at 150 plus 50 gives 500.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Cap1 * MOD_GLOBAL.gPARAMS02.CuartosExtras
                            mCONCEPTOS("04").Total += mCONCEPTOS("04").Cap2
                        Else
                            ' The query gets the company and worker keys, the period's date range,
                            ' the per-room price and the uppercased, trimmed form key. Only its
                            ' first row's COSTO_TOTAL and TOTAL_CUARTOS columns are read.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, MOD_GLOBAL.gPARAMS02.CuartosExtras, MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If dt IsNot Nothing Then
                                ' With an empty table, cuartos and costo keep their initial 0, so
                                ' Cap1 and Total both become 0.
                                If dt.Rows.Count > 0 Then
                                    row = dt.Rows(0)
                                    ' DBNull columns fall back to 0. IIf evaluates both branches,
                                    ' but row("COSTO_TOTAL") is readable either way.
                                    costo = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                                    cuartos = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)
                                End If
                                ' The room count from the query is stored in Cap1 so the concept
                                ' records its quantity alongside the cost.
                                mCONCEPTOS("04").Cap1 = cuartos
                                mCONCEPTOS("04").Total = costo
                            End If
                        End If

                        ' The amount is added to PGR1 whether it was captured or queried, so a
                        ' zero result leaves PGR1 unchanged.
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("04").Total
                        mCONCEPTOS("04").Exento = 0
                        mCONCEPTOS("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors, including a failed query or a non-numeric column value, are only shown.
            ' Total may already be reset to 0 and PGR1 left without this concept's amount.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#End Region

End Class
