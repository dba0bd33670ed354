' Computes payroll concept amounts for one worker and one period, with each method filling Total,
' Exento and Gravado on entries of the shared mCONCEPTOS collection. Day-count entries such as
' DNOM, SEPD, DVIG, DPEND and the DIAS* group carry values between methods: a method either writes
' its captured day count into them or reads its days from them. p_01, p_03 and p_05 add their
' totals into the PGR1 accumulator with +=, so each should run once per calculation and PGR1 must
' start from the desired base. p_01 assigns DNOM while p_02 adds to it, so p_01 has to run first.
' Every method catches its own exceptions and reports them in a message box, leaving any entries
' already written in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_DECLARATIONS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Base salary for concept 01, with three sources for the day count. If 01 was captured, Cap1
    ''' is a day count, otherwise Cap2 is a fixed amount. If 01 was not captured, the days come from
    ''' DVIG, and in mode "N" a valid salary vigency can replace the plain product. Example:
    ''' SueldoDiario 300 and Cap1 7 give a Total of 2100 and a DNOM of 7.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Captured values take precedence over the DVIG days and over any kardex
                        ' lookup.
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned here, not added to. p_02 later adds seventh-day
                                ' days on top, so calling p_02 first would lose its contribution.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ' Cap2 is used as a ready amount, and DNOM is left untouched on this
                            ' path.
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            If .Item("DVIG").Capturado Then
                                ' When DVIG itself was captured, its total is trusted as the day
                                ' count and the vigency lookup is skipped.
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' The same DVIG day count is stored here. Only the way Total is
                                ' derived differs from the branch above.
                                .Item("01").Cap1 = .Item("DVIG").Total
                                ' The kardex is loaded before the vigency check so that the check
                                ' and MovimientoEnPeriodoActualVigenciasSueldoDiario can see the
                                ' worker's movements.
                                mTRABAJADOR.LoadKardexBasico()
                                ' And does not short-circuit, so
                                ' GetValidaSueldosVigenciaMovimiento is called even when modo is
                                ' not "N". Both parts must be true to take the vigency path.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                                    ' The vigency value is used as the Total directly, not
                                    ' multiplied by Cap1, although Cap1 still holds the DVIG days.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If
                            End If
                        End If
                        ' Salary is treated as fully taxable, so Gravado always equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                        ' Accumulated into PGR1. Running this method twice in one calculation
                        ' would count the salary twice there.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller goes on with whatever entries
            ' were already updated.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Seventh-day pay for concept 02. A captured Cap1 is a day count and also updates DNOM and
    ''' SEPD. Otherwise the days come from SEPD according to gPARAMS02.PagoVigencia. Example: Cap1 1
    ''' at 300 gives 300, and DNOM goes from 7 to 8. Unlike p_01, it does not add to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is added to, not assigned, which relies on p_01 having set the base
                        ' days already.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Precedence is Cap1, then Cap2, then Cap3, with the first nonzero one
                    ' winning. The Cap2 and Cap3 amounts are taken as they are.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Only the exact text "NO" reads SEPD.Cap1. Any other value, including an
                    ' empty one, reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If


                    ' The uncaptured path always recomputes from days. A SEPD of 0 therefore
                    ' yields a Total of 0.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Refers to entry 02 by key rather than through the With, but it is the same
                ' entry.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absences for concept 02A, which yields a deduction. A captured Cap1 is a day
    ''' count that is written into DIASF, and the Total is the negated product. Otherwise the days
    ''' are read from DIASF. Example: 2 days at 300 give a Total of -600. Methods 02B to 02H follow
    ''' the same pattern, each with its own day entry.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02A")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' Indexing the collection directly uses its default property, so this
                            ' is the same as Item("DIASF").
                            mCONCEPTOS("DIASF").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' Cap2 and Cap3 are taken without a sign change, so they must already
                        ' carry the sign wanted in the Total.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' On this path DIASF must be filled before the call. Whatever it holds
                        ' becomes both Cap1 and the basis of the deduction.
                        .Cap1 = mCONCEPTOS.Item("DIASF").Total
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    ' No part of the deduction is exempt, so Gravado mirrors Total, including its
                    ' negative sign.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Illness incapacity for concept 02B, with DINCAP as its day entry. A captured Cap1 overwrites
    ''' DINCAP, while an uncaptured entry derives Cap1 from it. Days times daily salary are negated
    ''' in both cases.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With .Item("02B")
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
                        ' Example: DINCAP 3 at 250 gives -750.
                        .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity for concept 02C, with DIASM holding its days. Captured days are written
    ''' there, and uncaptured runs read them back.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02C")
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
                        ' Example: DIASM 4 at 200 gives -800.
                        .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity for concept 02D, with DIAST as its day entry. The Cap1 priority and
    ''' negation follow the 02A rules.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02D")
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
                        ' Example: DIAST 1 at 300 gives -300.
                        .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Solidarity leave for concept 02E, with DIASO as its day entry. Days are deducted at the
    ''' daily salary unless Cap2 or Cap3 gives the amount directly.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02E")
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
                        ' A DIASO of 0 leaves both Cap1 and Total at 0.
                        .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid leave for concept 02F, with DIASP as its day entry. It is computed the same way as
    ''' the other deduction concepts.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                With .Item("02F")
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
                        ' Example: DIASP 2 at 300 gives -600.
                        .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late arrivals for concept 02G, with DIASR holding the count. The count is priced as whole
    ''' days of salary and negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02G")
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
                        ' Example: DIASR 1 at 280 gives -280.
                        .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension for concept 02H, with DIASS as its day entry. Captured days are stored there, and
    ''' uncaptured runs read them.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02H")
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
                        ' Example: DIASS 3 at 300 gives -900.
                        .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid leave for concept 02I, with DIASC as its day entry. The captured Cap1 path negates the
    ''' product, while the uncaptured path below does not.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                With .Item("02I")
                    If .Capturado Then
                        If .Cap1 <> 0 Then


                            mCONCEPTOS.Item("DIASC").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DIASC").Total
                        ' No -1 factor is applied here, so DIASC 2 at 300 gives a Total of +600.
                        .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave for concept 02P. When captured, Cap1 is an amount, not a day count, and Cap2
    ''' and Cap3 are ignored. When uncaptured, the DPXP days are priced at the daily salary as a
    ''' positive Total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("02P")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DPXP").Total
                        ' Example: DPXP 5 at 300 gives 1500.
                        .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' COMISIONES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' There is no Capturado check, and the first nonzero of Cap1, Cap2 and Cap3 wins.
                ' If all three are zero, Total keeps whatever it already held and that value still
                ' reaches PGR1.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Added to PGR1 before the tax split. The full commission counts toward that
                ' accumulator.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CUARTOS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Reset first so that an uncaptured entry ends at 0 instead of keeping a previous
                ' value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Cap1 is a count priced at the gPARAMS02.CuartosExtras rate, and Cap2 is
                    ' added as a flat amount. Example: 3 at 150 plus 50 gives 500. This concept is
                    ' not added to PGR1.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending days for concept 05, with the day count kept in DPEND. The count is either captured
    ''' or derived from the gap between the worker's last hire or rehire in the previous period and
    ''' the start of this period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND starts at 0, but entry 05 is not reset. If no branch below sets it, 05
                ' keeps its earlier Cap1 and Total.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with a Cap1 of 0 updates nothing in entry 05.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' All three conditions must hold: no perceptions in the previous period, a
                    ' last movement of "A" or "R", and that movement dated inside the previous
                    ' period's range.
                    If (mTRABAJADOR.PercPeriodoAnt = 0) And ((mTRABAJADOR.UltimoMovimiento = "A") Or (mTRABAJADOR.UltimoMovimiento = "R")) AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' Counts the days from the movement date to the start of this period.
                        ' Example: a movement on day 10 and a period starting on day 15 give 5.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' Negative gaps are clamped to 0, so a movement after the period start
                        ' adds nothing.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' Adds entry 05 as it stands, which includes a value left over when neither branch
                ' assigned it.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Infonavit reimbursement for concept 06. When captured, Cap1 is the amount. Otherwise the
    ''' Total already in the entry is kept, and it is not added to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount is exempt, so Gravado is forced to 0 whatever the Total is.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

End Class
