' Calculates payroll earning and deduction concepts for one worker and one period by reading and
' rewriting items of the shared concepts collection, keyed by short codes. Each method settles one
' concept's Total. It uses the values captured by hand (Capturado with Cap1, Cap2 or Cap3) when
' present, and otherwise derives the Total from a day-count concept and the worker's daily or
' monthly salary. Every method then sets Exento to 0, so Gravado always equals Total. Earnings 01,
' 01A, 01B, 03 and 04 are also added into PGR1, so each call adds its Total there again. Some
' methods write day counts (DNOM, SEPD, DIASF and others) that other methods read, so the order in
' which they run matters.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Computes base salary as days times SueldoDiario. The mANUALES, mSALDOS, mTIEMPoEXTRA and
    ''' modo parameters are not read here. Results exist only in the concept items, because no value
    ''' is returned.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' When captured, a nonzero Cap1 counts as days and a nonzero Cap2 as a fixed
                    ' amount; Cap1 wins if both are set.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' This assigns DNOM rather than adding to it. p_02_SeptimoDia later
                            ' adds its days to DNOM with +=, so this method must run first or the
                            ' seventh-day days are lost.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)

                        ' A captured amount is taken as the Total directly, and DNOM is left
                        ' unchanged.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If

                    Else
                        ' When not captured, the days come from DVIG's Total in both branches. For
                        ' example, DVIG 15 with SueldoDiario 300 gives Cap1 15 and Total 4500.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        End If
                    End If

                    ' With Exento fixed at 0, the whole salary is taxable: Gravado = Total - 0.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' The Total accumulates into PGR1 instead of replacing it, so PGR1 must be
                    ' reset elsewhere before a recalculation, or this amount is counted twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            ' Any exception is only shown to the user and is not rethrown. Assignments made before
            ' the failure stay in the collection, and the later steps of this method, including
            ' the PGR1 addition, are skipped.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes fee pay as one flat amount rather than from days: either the captured Cap1 or the
    ''' worker's full monthly salary.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' Not captured means the whole SueldoMensual, with no proration for the period
                    ' length or for days worked.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' The PGR1 addition comes before Exento and Gravado are set. That is harmless
                ' here, because those fields do not change Total.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes assimilable fee pay from captured input only; there is no salary-based fallback.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' When not captured, Total keeps whatever value it already held, and that prior
                ' value is still added to PGR1 below.
                If .Item("01B").Capturado = True Then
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
    ''' Computes seventh-day pay. When captured, it records its days in DNOM and SEPD; otherwise it
    ''' takes its days from SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to DNOM, which p_01_Sueldo assigned. For example, 15 salary days
                        ' and 2 seventh days give DNOM 17 only if p_01_Sueldo ran first.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD's Total is overwritten with the captured days. The non-captured
                        ' branch below reads the same field when PagoVigencia is not "NO".
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are used as fixed amounts without any day multiplication,
                    ' and neither changes DNOM or SEPD.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' The check is an exact, case-sensitive string match: only "NO" selects
                    ' SEPD.Cap1, and any other value, including "no", selects SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' For example, SEPD supplying 2 days with SueldoDiario 300 gives Cap1 2 and
                    ' Total 600.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)

                End If

                ' This is the same item as the With target. Unlike the 01 earnings, this concept
                ' is not added to PGR1.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the deduction for unjustified absences: days times SueldoDiario, made negative. The
    ''' day count is shared with the DIASF concept, written when captured and read when not. The 02B
    ''' to 02H and 02J methods below follow the same pattern, each with its own day concept.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Only this days-based path flips the sign. For example, 2 days at 300
                        ' gives Total -600, and DIASF.Total becomes 2.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ' Cap2 and Cap3 are stored exactly as entered, so a deduction entered this way
                    ' keeps whatever sign the user typed.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' Cap1 is refreshed from DIASF on each non-captured run, so the item always
                    ' shows the days that produced its Total.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total


                    ' Both sides of the 15-day test produce the same result: DIASF days times
                    ' SueldoDiario, negated.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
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
    ''' Computes the general-illness disability deduction, using DINCAP as its day count and the
    ''' same captured-or-derived negative formula as p_02A_FaltaInjust.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02B")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the maternity disability deduction, using DIASM as its day count. For example, 7
    ''' days at 250 gives Total -1750.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the work-risk disability deduction, using DIAST as its day count. A captured Cap1
    ''' overwrites DIAST.Total, and a derived run reads it back.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02D")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the deduction for this leave type, using DIASO as its day count. Captured Cap2 and
    ''' Cap3 bypass the multiplication and the negation.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02E")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the deduction for unpaid leave, using DIASP as its day count. With zero days and
    ''' nothing captured, Total and Gravado end at 0.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02F")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the deduction for late arrivals. DIASR is multiplied by the full SueldoDiario, so
    ''' its value counts as whole days, not minutes or occurrences.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02G")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the suspension deduction, using DIASS as its day count and the same negative
    ''' days-times-daily-wage formula.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02H")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes paid leave with the same structure as the deductions but without the negation. For
    ''' example, 3 DIASC days at 300 gives Total +900.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02I")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes paternity leave as a positive amount. It differs from the other 02 concepts because
    ''' a captured Cap1 is the amount itself, not days; Cap2 and Cap3 are ignored, and no day
    ''' concept is written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    ' When not captured, the days come from DPXP and are paid at SueldoDiario. For
                    ' example, 5 days at 300 gives 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the rest-for-vacation deduction, using DIASX as its day count, negated like the
    ''' absence deductions.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("02J")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes commissions from the first nonzero of Cap1, Cap2 and Cap3 as a fixed amount.
    ''' Capturado is not checked.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS


                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    ' If all three are zero, Total is not reset and keeps its previous value,
                    ' which is then added to PGR1.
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
    ''' Computes the pay for extra quarter-hours, either from captured input or from the database.
    ''' The nested With blocks are not referenced, because every member access is qualified.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DATOS As System.Data.DataTable = New System.Data.DataTable
        Dim DATO As System.Data.DataRow
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim ImporteCuartos As Double = 0.0
                        Dim CantidadCuartos As Integer = 0
                        ' Total starts from 0, so a failed or empty lookup below leaves no stale
                        ' amount from a previous run.
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado = True Then
                            ' Captured Cap1 is the count, priced at gPARAMS02.CuartosExtras, and
                            ' Cap2 is added as an extra amount. For example, 3 at 150 plus 50
                            ' gives 500.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else

                            ' CalculoCuartosExtras receives the trimmed company and worker keys,
                            ' the period bounds, the unit rate and the upper-cased form key, and
                            ' returns a table of which only the first row is used.
                            DATOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            ' If the table is Nothing, Cap1 keeps its old value and Total stays at
                            ' 0.
                            If Not DATOS Is Nothing Then
                                If DATOS.Rows.Count > 0 Then
                                    DATO = DATOS.Rows.Item(0)
                                    ' A DBNull column counts as 0. Because IIf evaluates both
                                    ' arguments, DATO.Item for the column is read either way.
                                    ImporteCuartos = IIf(Not IsDBNull(DATO.Item("COSTO_TOTAL")), DATO.Item("COSTO_TOTAL"), 0)
                                    CantidadCuartos = IIf(Not IsDBNull(DATO.Item("TOTAL_CUARTOS")), DATO.Item("TOTAL_CUARTOS"), 0)
                                End If

                                ' With a table that has no rows, these assignments still run and
                                ' set Cap1 and Total to 0.
                                mCONCEPTOS.Item("04").Cap1 = CantidadCuartos
                                mCONCEPTOS.Item("04").Total = ImporteCuartos
                            End If

                        End If

                        ' Added to PGR1 after the lookup, so a database value flows into the same
                        ' running total as the salary and commissions.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            ' A failure in the lookup or the arithmetic is only shown to the user. Total keeps
            ' whatever was assigned before the error, and PGR1 is not updated.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

End Class
