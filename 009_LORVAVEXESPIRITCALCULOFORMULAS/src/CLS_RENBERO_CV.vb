' Computes payroll concept amounts for one worker in one period. Each method reads its entry from
' the shared mCONCEPTOS collection by code. When Capturado is set it uses the captured values
' Cap1, Cap2 or Cap3; otherwise it uses day counters held in other entries or the worker's salary.
' It then writes Total, Exento and Gravado. Every method sets Exento to zero, so Gravado always
' equals Total. Earnings methods add their Total into the "PGR1" entry, and several methods read
' or write counter entries such as "DNOM" and "SEPD", so the order in which they run matters. Each
' method catches its own exceptions, shows them in a message box, and returns Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.BO
Imports LORVAVEX.DA
Imports System.Data.SqlClient

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

    Private OPERACION As String


#Region "CONCEPTO"

    ''' <summary>
    ''' Base salary, concept "01". When captured, Cap1 is a day count multiplied by SueldoDiario,
    ''' and Cap2 is a fixed amount. When not captured, the days come from the "DVIG" total. For
    ''' example, SueldoDiario 300 with Cap1 7 gives Total 2100 and sets DNOM to 7. modo is only
    ''' compared with "N" to decide whether the vigencia-based daily salary path applies.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("01").Capturado = True Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned here, not accumulated. If this method ran after
                                ' p_02_SeptimoDia, this line would discard the days that method
                                ' added to DNOM.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = CDbl(mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1)
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        ElseIf mCONCEPTOS.Item("DVIG").Capturado Then
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            mCONCEPTOS.Item("01").Total = CDbl(mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1)
                        Else

                            ' Cap1 is filled from DVIG before the vigencia branch, so the Else
                            ' path below can multiply it by SueldoDiario.
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            'Obtiene vigencia de sueldo diario de acuerdo al proyecto y tipo de periodo
                            mTRABAJADOR.LoadKardexBasico()

                            ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                            ' called even when modo is not "N". Both conditions must be true for
                            ' the vigencia path.
                            If ((mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) And modo = "N")) Then

                                'Asigna NUEVO sd de acuerdo a vigencia y movimiento
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())

                                ' On this path Total is vig_sueldo_diario as left by the previous
                                ' call, with no multiplication by Cap1 in this method.
                                mCONCEPTOS.Item("01").Total = CDbl(mTRABAJADOR.vig_sueldo_diario)
                            Else
                                mCONCEPTOS.Item("01").Total = CDbl(mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1)

                            End If
                        End If
                        ' All three paths converge here. The whole salary is taxable, so Gravado
                        ' equals Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                        ' PGR1 is accumulated, not assigned, so it holds the sum of every earnings
                        ' concept run so far. Running this method twice in one pass would add the
                        ' salary twice.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' If an exception occurs before the PGR1 line, the entry keeps whatever fields were
            ' already written and PGR1 is not increased.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fee concept "01A". A captured Cap1 is used as the amount; otherwise SueldoMensual is paid
    ''' whole. For example, SueldoMensual 12000 gives Total 12000, and that amount is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        ' No days or period length are applied, so the full monthly figure is
                        ' taken whatever the period type.
                        mCONCEPTOS.Item("01A").Total = CDbl(.SueldoMensual)
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = CDbl(0)
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "01B" only sets Total when captured, as Cap1. Otherwise Total keeps whatever value
    ''' it already had, and that value is still added to PGR1 and becomes Gravado.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = CDbl(0)
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay, concept "02". Days times SueldoDiario; for example, 1 day at 300 gives 300.
    ''' Unlike the "01" concepts, this amount is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then 'Modificado para administrar cap1, cap2 y cap3 3/Oct/2006
                    If .Cap1 <> 0 Then
                        .Total = CDbl(.Cap1 * mTRABAJADOR.SueldoDiario)
                        ' DNOM is increased, not replaced, so the days counted by "01" stay in it.
                        ' SEPD.Total records the captured days for other readers.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are taken as finished amounts, in that priority, and
                    ' leave DNOM and SEPD unchanged.
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    ' The comparison is an exact, case-sensitive match on "NO". Any other setting
                    ' takes the days from SEPD.Total instead of SEPD.Cap1.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = CDbl(.Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                ' Exento and Gravado are written through the collection, not the With item, but
                ' they refer to the same "02" entry.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences, concept "02A", as a negative amount. For example, 2 days at
    ''' SueldoDiario 300 give -600, and the days are recorded in DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Only the Cap1 path is negated. Cap2 and Cap3 keep the sign they were
                        ' entered with.
                        .Total = CDbl((.Cap1 * mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is overwritten with the DIASF count so that Cap1 and Total describe the
                    ' same days after the calculation.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = CDbl((mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1)
                    Else
                        .Total = CDbl((mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1)
                    End If
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General illness leave, concept "02B". Days from Cap1, or from DINCAP when not captured,
    ''' times SueldoDiario, stored as a negative amount.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' The captured days are written to DINCAP so that other readers of that
                        ' counter see the same figure.
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = CDbl(mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1 'Modificado por pruebas
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity leave, concept "02C". Days come from Cap1 or from DIASM and are deducted at
    ''' SueldoDiario. For example, 3 days at 250 give -750.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = CDbl((mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk leave, concept "02D". Same captured and derived rules as the other leave concepts,
    ''' using DIAST as the day counter, with a negative Total.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = CDbl((mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02E" deducts DIASO days at SueldoDiario. A captured Cap1 also updates DIASO, while
    ''' Cap2 and Cap3 are used as entered, without negation.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = CDbl((mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid leave, concept "02F", using DIASP. A non-captured entry always copies the DIASP count
    ''' into Cap1, including a zero count, which gives Total 0.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = CDbl((mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tardiness, concept "02G". Each unit counted in DIASR or in Cap1 is deducted as one full
    ''' SueldoDiario. For example, 2 counts at 300 give -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = CDbl((mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension, concept "02H". DIASS days are deducted at SueldoDiario, and a captured Cap1
    ''' overwrites DIASS with the captured value.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = CDbl((mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid permit, concept "02I", with days in DIASC, paid at the daily salary whether the days
    ''' are captured in Cap1 or counted. Cap2 and Cap3 are used as entered.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' Unlike the neighbouring day concepts, this product is not negated, so
                        ' the permit adds pay.
                        .Total = CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = CDbl((mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario))
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave, concept "02P", paid as a positive amount. When captured, Cap1 is the amount
    ''' itself and Cap2 and Cap3 are ignored. Otherwise, DPXP days times SueldoDiario are used; for
    ''' example, 5 days at 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = CDbl((.Cap1))
                    Else
                        .Total = 0
                    End If
                Else
                    ' The derived path treats Cap1 as a day count copied from DPXP, whereas the
                    ' captured path above treats Cap1 as money.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = CDbl((mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario))
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest for vacation, concept "02J". Days from Cap1 or DIASX, times SueldoDiario, stored
    ''' negative. Only a captured Cap1 writes back to DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = (CDbl((.Cap1 * mTRABAJADOR.SueldoDiario))) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = CDbl((mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario)) * -1
                End If
                .Exento = CDbl(0)
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Commissions, concept "03". Capturado is not checked: the first non-zero of Cap1, Cap2 and
    ''' Cap3 becomes Total. For example, Cap1 0 and Cap2 1500 give 1500.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                .Item("03").Exento = CDbl(0)
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms, concept "04". Total is reset to zero first, so a missing result from the
    ''' calculation leaves 0, not a stale amount. A captured entry pays Cap1 rooms at
    ''' gPARAMS02.CuartosExtras plus Cap2; for example, 4 rooms at 50 plus 20 give 220.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' This empty table is replaced by the table returned from CalculoCuartosExtras, so it is
        ' only used when the captured path runs.
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim REG As DataRow
                        Dim DinT As Double = 0, CUARTOS As Integer = 0
                        'Parámetros para cálculo de cuartos extras
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado = True Then
                            mCONCEPTOS.Item("04").Total = CDbl(mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2

                        Else
                            ' The query is scoped by company key, worker key and the period's
                            ' start and end dates. The form key is upper-cased and trimmed before
                            ' it is passed.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If Not dt Is Nothing Then
                                If dt.Rows.Count > 0 Then
                                    ' Only the first row is read; any further rows in the result
                                    ' are ignored.
                                    REG = dt.Rows(0)
                                    ' IIf evaluates both arms, so each column is read in every
                                    ' case. A DBNull value becomes 0 rather than raising an error.
                                    DinT = IIf(Not IsDBNull(REG("COSTO_TOTAL")), REG("COSTO_TOTAL"), 0)
                                    CUARTOS = IIf(Not IsDBNull(REG("TOTAL_CUARTOS")), REG("TOTAL_CUARTOS"), 0)
                                End If
                                ' This runs whenever a table came back, even with no rows, so an
                                ' empty result sets Cap1 and Total to 0. A Nothing result leaves
                                ' Cap1 unchanged.
                                mCONCEPTOS.Item("04").Cap1 = CUARTOS
                                mCONCEPTOS.Item("04").Total = DinT
                            End If
                        End If
                        ' Whichever path produced it, the amount joins the PGR1 running sum and is
                        ' fully taxable.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = CDbl(0)
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' A failure in the query or in the column conversions lands here, after Total has
            ' already been reset to 0.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
