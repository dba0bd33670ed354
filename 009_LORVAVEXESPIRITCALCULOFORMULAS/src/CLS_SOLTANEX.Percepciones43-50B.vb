' Computes a group of perception concepts for one worker in a payroll run. Each method reads and
' writes entries of the shared concept collection, keyed by concept code. Most methods follow one
' pattern: a captured concept takes its amount from the first nonzero of Cap1, Cap2 and Cap3, or
' from Cap1 alone. Otherwise the amount is derived from balances, annual accumulations, worker pay
' or an incapacity table, and then the Exento and Gravado split is set. Several methods feed
' running totals such as PGR1, PSGR, EX46 and EX49 with +=, and some need others to run first: 44Z
' needs 44, 44A and 28, and 46B, 46C and 46D read totals written by 46A. Each method catches any
' exception, shows it in a message box and returns, keeping whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured amounts win in the order Cap1, Cap2, Cap3, so a Cap2 entry is ignored whenever Cap1
    ''' is nonzero, and all three at zero give a Total of zero. Otherwise Total comes from saldo 54,
    ''' and when that saldo is missing Total keeps whatever value it already had.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("44").Capturado = True Then
                    If .Item("44").Cap1 <> 0 Then
                        .Item("44").Total = .Item("44").Cap1
                    ElseIf .Item("44").Cap2 <> 0 Then
                        .Item("44").Total = .Item("44").Cap2
                    ElseIf .Item("44").Cap3 <> 0 Then
                        .Item("44").Total = .Item("44").Cap3
                    Else
                        .Item("44").Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Item("44").Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Both parts are zeroed after either branch, so this amount never enters the
                ' exempt or taxable totals.
                .Item("44").Exento = 0
                .Item("44").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44_DevolucionFondoAhorroTrabajador, applied to concept 44A, with saldo 54A
    ''' as the uncaptured source.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("44A").Capturado = True Then
                    If .Item("44A").Cap1 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap1
                    ElseIf .Item("44A").Cap2 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap2
                    ElseIf .Item("44A").Cap3 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap3
                    Else
                        .Item("44A").Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Item("44A").Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Item("44A").Exento = 0
                .Item("44A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured amounts follow the Cap1, Cap2, Cap3 priority; otherwise Total is derived from
    ''' concepts 54 and 71. Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    If .Item("43").Cap1 <> 0 Then
                        .Item("43").Total = .Item("43").Cap1
                    ElseIf .Item("43").Cap2 <> 0 Then
                        .Item("43").Total = .Item("43").Cap2
                    ElseIf .Item("43").Cap3 <> 0 Then
                        .Item("43").Total = .Item("43").Cap3
                    Else
                        .Item("43").Total = 0
                    End If
                Else
                    ' Division binds before subtraction, so only half of concept 71 is taken off:
                    ' an annual accumulation of 1000 with 71 at 300 gives 1000 - 150 = 850.
                    ' Concept 71 must already hold its Total for this period when this runs.
                    .Item("43").Total = .Item("54").AcumuladoAnual - .Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as concept 43, also built from 54 and 71, so without captured values
    ''' 43 and 43A come out equal.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("43A").Capturado = True Then
                    If .Item("43A").Cap1 <> 0 Then
                        .Item("43A").Total = .Item("43A").Cap1
                    ElseIf .Item("43A").Cap2 <> 0 Then
                        .Item("43A").Total = .Item("43A").Cap2
                    ElseIf .Item("43A").Cap3 <> 0 Then
                        .Item("43A").Total = .Item("43A").Cap3
                    Else
                        .Item("43A").Total = 0
                    End If
                Else
                    .Item("43A").Total = .Item("54").AcumuladoAnual - .Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into one amount and then clears those three, so the pieces
    ''' are not counted again; it must run after all three have been computed.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the other captured branches, all three captures at zero leave Total
                ' unchanged here rather than setting it to zero.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 at 500, 44A at 500 and 28 at 40 give 1040.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The sources are cleared in both branches, so a captured 44Z also discards the
                ' computed 44, 44A and 28 amounts.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds a monthly limit prorated by paid days and the remaining annual exempt room. It then
    ''' sets the amount and its exempt part, and adds the taxable excess to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim wMAXIMO As Double
        Dim XMENSUAL As Double
        Dim mDIASMES As Integer
        Dim DIARIO As Double, MENSUAL As Double, ANUAL As Double
        Dim wDIAS As Double
        Dim wLIMITE_ANUAL As Double
        Dim wEXCENTO As Double

        Try
            With mPERIODO
                ' Days in the month of the period's start date are the divisor for the prorating
                ' below, for example 31 for a period starting in a 31-day month.
                mDIASMES = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                ' Paid days: regular, vacation and the other listed day counts are added before
                ' absences are removed.
                wDIAS = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("SEPD").Total
            End With
            'DPEND descanso pendiente, SEPD septimos pendientes

            With mTRABAJADOR
                ' Takes the first character of the trimmed worker type; an empty type yields an
                ' empty string and so takes the non-S branch. Only non-S workers lose the days in
                ' DINCAP, DIASM and DIAST.
                If Mid(.TipoTrabajador.Trim, 1, 1) <> "S" Then
                    With mCONCEPTOS
                        wDIAS = wDIAS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    End With
                End If
            End With

            With mCONCEPTOS
                ' These absence counts are subtracted for every worker type. wDIAS is not floored,
                ' so absences larger than paid days give a negative count.
                wDIAS = wDIAS - (.Item("DIASF").Total)
                wDIAS = wDIAS - (.Item("DIASJ").Total)
                wDIAS = wDIAS - (.Item("DIASP").Total)
                wDIAS = wDIAS - (.Item("DIASR").Total)
                wDIAS = wDIAS - (.Item("DIASS").Total)
                wDIAS = wDIAS - (.Item("DIASX").Total)    '  incapacidad por accidente de trabajo no efectua salario
            End With

            ' The daily base depends on a string flag compared with "SI", while the annual limit
            ' depends on a separate Boolean flag, so the two bases can differ.
            DIARIO = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            wLIMITE_ANUAL = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' 30.4 days per month turns the daily base into a monthly figure, which is then
            ' prorated: a base of 100 gives 3040, and 15 days in a 30-day month give 3040 / 30 *
            ' 15 = 1520.
            MENSUAL = DIARIO * 30.4

            MENSUAL = (MENSUAL / mDIASMES) * wDIAS
            ' Remaining exempt room is the limit base times 30.4, less what EX49 has already
            ' accumulated, floored at zero. A base of 100 with 2500 accumulated leaves 3040 - 2500
            ' = 540.
            ANUAL = wLIMITE_ANUAL * 30.4
            ANUAL = ANUAL - mANUALES.Item("EX49").AcumuladoMensual
            ANUAL = IIf(ANUAL <= 0, 0, ANUAL)

            With mCONCEPTOS
                If .Item("45").Capturado = True Then
                    ' A captured Cap1 is used as is and is not capped by the monthly limit; only
                    ' its exempt part is limited to the remaining room.
                    wMAXIMO = .Item("45").Cap1
                    If wMAXIMO > ANUAL Then
                        wEXCENTO = ANUAL
                    Else
                        wEXCENTO = wMAXIMO
                    End If
                Else
                    wMAXIMO = 0
                    .Item("45").Total = 0
                    ' Cap3 records the computed day count in the uncaptured case.
                    .Item("45").Cap3 = wDIAS
                    XMENSUAL = 0
                    With mTRABAJADOR
                        ' S workers get a fixed monthly amount prorated by days. Others get daily
                        ' salary times days times a factor: a salary of 200, 15 days and a factor
                        ' of 0.1 give 300.
                        If Mid(.TipoTrabajador.Trim, 1, 1) = "S" Then
                            XMENSUAL = gPARAMS02.ValesDespensaSc
                            wMAXIMO = (XMENSUAL / mDIASMES) * wDIAS
                        Else
                            XMENSUAL = gPARAMS02.ValesDespensaCp
                            wMAXIMO = .SueldoDiario * wDIAS * XMENSUAL
                        End If
                    End With

                    ' The amount is capped at the prorated monthly limit, and the exempt part is
                    ' then capped at the remaining room, so the exempt part never exceeds either.
                    If wMAXIMO > MENSUAL Then
                        wMAXIMO = MENSUAL
                    End If
                    If wMAXIMO > ANUAL Then
                        wEXCENTO = ANUAL
                    Else
                        wEXCENTO = wMAXIMO
                    End If
                End If

                ' Nothing is written when the amount is zero or negative, leaving EX49 and PSGR
                ' unchanged. Otherwise the gap between Total and Exento is added to PSGR, so each
                ' call adds again.
                If wMAXIMO > 0 Then
                    .Item("45").Total = wMAXIMO
                    .Item("EX49").Total = wEXCENTO
                    .Item("45").Exento = wEXCENTO
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If

            End With

        Catch ex As Exception
            ' The worker key is included so a failure can be traced to one worker.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter is nonzero. Cap1 counts days at 40% of daily
    ''' salary (200 a day for 3 days gives 240), Cap2 counts days at full daily salary, and Cap3 is
    ''' a ready amount. With all three at zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' A parameter of 1 makes the whole amount taxable and 2 makes it exempt;
                        ' any other nonzero value computes Total but leaves the split as it was.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If

                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits incapacity pay into four concepts, 46A to 46D, from the first matching incapacity
    ''' row. Only 46A's exempt part is added to EX46 here; 46B, 46C and 46D are left for their own
    ''' methods.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim wEX40 As Double
        Dim wEX60 As Double
        Dim wEX_I As Double
        Dim wEX_Y As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46A").Capturado = True Then
                        ' When 46A is captured, only 46A is set, from Cap1, and 46B to 46D keep
                        ' their current totals.
                        mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap1
                    Else
                        ' Single quotes in the worker key are doubled so the key stays one literal
                        ' inside the DataTable filter expression.
                        Dim queryExpression As String = "(CLAVE_TRABAJADOR = '" & .Clave.Trim.Replace("'", "''") & "')"
                        Dim ROWS() As DataRow = MOD_TABLAS.gdtINCAPACIDADESANTI.Select(queryExpression)

                        ' Only the first matching row is used. With no row, the four amounts stay
                        ' at their zero defaults and are still written below, clearing 46A to 46D.
                        If ROWS.Length > 0 Then
                            With ROWS(0)
                                Dim wDU As Integer = .Item("duracion")
                                Dim wTP As String = .Item("tipo")
                                Dim wCL As String = .Item("clasificacion")
                                wEX40 = 0
                                wEX60 = 0
                                wEX_I = 0
                                wEX_Y = 0

                                ' For EG with a classification starting with 2, three days are
                                ' removed from the duration, so 10 days becomes 7; durations of 3
                                ' or less stay as they are.
                                If wTP.Trim = "EG" AndAlso Mid(wCL, 1, 1) = "2" AndAlso wDU > 3 Then
                                    wDU = wDU - 3
                                End If

                                ' TipoFactor must equal one of the listed codes as a whole; a
                                ' blank or partial code falls to the other rule.
                                If Array.IndexOf(New String() {"CB", "CC", "CD", "CE", "SA"}, mTRABAJADOR.TipoFactor.Trim) >= 0 Then
                                    If wTP.Trim = "EG" Then
                                        ' For the listed factor types, EG is paid on daily salary
                                        ' and split 40% into 46A and 60% into 46B: a salary of 200
                                        ' over 7 days gives 560 and 840.
                                        wEX40 = mTRABAJADOR.SueldoDiario * wDU * 0.4
                                        wEX60 = mTRABAJADOR.SueldoDiario * wDU * 0.6
                                        wEX_I = 0
                                        wEX_Y = 0
                                    Else
                                        ' AT and RT pay the full integrated salary for the days
                                        ' into 46C, and the four types on the next test pay it
                                        ' into 46D. Any other type leaves all four at zero.
                                        If wTP.Trim = "AT" Or wTP.Trim = "RT" Then
                                            wEX40 = 0
                                            wEX60 = 0
                                            wEX_I = mTRABAJADOR.SueldoIntegrado * wDU
                                            wEX_Y = 0
                                        End If
                                        If wTP.Trim = "POS" Or wTP.Trim = "ENL" Or wTP.Trim = "PRE" Or wTP.Trim = "MAT" Then ' tipo prenatal
                                            wEX40 = 0
                                            wEX60 = 0
                                            wEX_I = 0
                                            wEX_Y = mTRABAJADOR.SueldoIntegrado * wDU
                                        End If
                                    End If

                                Else
                                    ' Outside the listed factor types, EG pays only the 60% part,
                                    ' on integrated salary rather than daily salary, and 46A gets
                                    ' nothing.
                                    If wTP.Trim = "EG" Then
                                        wEX40 = 0
                                        wEX60 = mTRABAJADOR.SueldoIntegrado * wDU * 0.6
                                        wEX_I = 0
                                        wEX_Y = 0
                                    Else
                                        If wTP.Trim = "AT" Or wTP.Trim = "RT" Then
                                            wEX40 = 0
                                            wEX60 = 0
                                            wEX_I = mTRABAJADOR.SueldoIntegrado * wDU
                                            wEX_Y = 0
                                        End If
                                        If wTP.Trim = "POS" Or wTP.Trim = "ENL" Or wTP.Trim = "PRE" Or wTP.Trim = "MAT" Then
                                            wEX40 = 0
                                            wEX60 = 0
                                            wEX_I = 0
                                            wEX_Y = mTRABAJADOR.SueldoIntegrado * wDU
                                        End If
                                    End If
                                End If

                            End With
                        End If
                        ' All four totals are overwritten, replacing any earlier value.
                        mCONCEPTOS.Item("46A").Total = wEX40
                        mCONCEPTOS.Item("46B").Total = wEX60
                        mCONCEPTOS.Item("46C").Total = wEX_I
                        mCONCEPTOS.Item("46D").Total = wEX_Y
                    End If
                End With

                ' Whichever path set 46A, it is wholly exempt and its amount is added to the EX46
                ' running total.
                .Item("46A").Exento = .Item("46A").Total
                .Item("46A").Gravado = 0
                .Item("EX46").Total += .Item("46A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Keeps the Total left by p_46A_INCAPACIDAD_AL_40 unless 46B is captured, in which case Cap1
    ''' replaces it. The amount is wholly exempt and added to EX46, so this must run after
    ''' p_46A_INCAPACIDAD_AL_40, and each call adds again.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado = True Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0
                .Item("EX46").Total += .Item("46B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 46B, applied to the amount that p_46A_INCAPACIDAD_AL_40 writes to 46C.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado = True Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0
                .Item("EX46").Total += .Item("46C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 46B, applied to 46D, which p_46A_INCAPACIDAD_AL_40 also writes.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado = True Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0
                .Item("EX46").Total += .Item("46D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exempt rule for 46E; without a capture it uses whatever Total the concept already
    ''' holds, since no method here computes it.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado = True Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0
                .Item("EX46").Total += .Item("46E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise Total keeps its earlier value. The amount is added
    ''' to PGR1 and is wholly taxable.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado = True Then
                    .Item("47").Total = .Item("47").Cap1
                End If

                .Item("PGR1").Total += .Item("47").Total
                .Item("47").Exento = 0
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as concept 47: Cap1 when captured, the amount added to PGR1, and no
    ''' exempt part.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado = True Then
                    .Item("48").Total = .Item("48").Cap1
                End If
                .Item("PGR1").Total += .Item("48").Total
                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as concept 47.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado = True Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
                .Item("PGR1").Total += .Item("49Y").Total
                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as concept 47.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado = True Then
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If
                .Item("PGR1").Total += .Item("49Z").Total
                .Item("49Z").Exento = 0
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Does not check Capturado: the first nonzero of Cap1, Cap2 and Cap3 becomes Total, and with
    ''' all three at zero Total keeps its earlier value. The amount goes to PGR1 and is wholly
    ''' taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as concept 47.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("50B").Capturado = True Then
                    .Item("50B").Total = .Item("50B").Cap1
                End If
                .Item("PGR1").Total += .Item("50B").Total
                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

End Class
