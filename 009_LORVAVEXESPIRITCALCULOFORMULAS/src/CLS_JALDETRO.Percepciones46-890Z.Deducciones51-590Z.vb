' Computes a set of payroll concepts (incapacity payments, reimbursements, savings-fund
' settlements, adjustments and two tax deductions) for one worker and period. Every method reads
' and writes entries of the shared concepts collection by code, setting Total and usually
' splitting it into Exento and Gravado. Several methods also add into running aggregate entries:
' EX46 for the incapacity exemptions and PGR1 for the taxed perceptions. p_46A_INCAPACIDAD_AL_40
' writes the computed totals of 46B, 46C and 46D, so it must run before their methods, and d_51x
' reads 31, EX31 and 31A, so those must be settled first. Each method catches its own errors,
' shows a message box and keeps whatever it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MODELO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PERDEDERc

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Chooses the amount from the first non-zero capture: Cap1 is days paid at 40% of
    ''' SueldoDiario, Cap2 days at full SueldoDiario, and Cap3 a direct amount. For example,
    ''' SueldoDiario 500 with Cap1 = 3 gives 500 × 0.4 × 3 = 600. If all three captures are zero,
    ''' Total keeps its earlier value. A Subsidio_Incap of 0 skips the concept entirely.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Subsidio_Incap 1 makes the whole Total taxed and 2 makes it exempt. Any
                    ' other non-zero value computes Total but leaves the Exento/Gravado split as
                    ' it was.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the calculation continues with
            ' whatever values were set before the failure.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits one incapacity into four bases, written to 46A (40%), 46B (60%), 46C and 46D, from
    ''' the worker's incapacity record. A captured 46A uses Cap1 only and leaves 46B–46D untouched.
    ''' Otherwise all four are overwritten, even with zeros when no record is found. On both paths
    ''' 46A ends fully exempt and is added to EX46.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mDIAS As Integer, mTIPO_INCAP As String, mCLASIFICACION As String, mCLAVE_TRABAJADOR As String
                Dim drs() As DataRow
                Dim mBASE_40 As Double = 0, mBASE_60 As Double = 0, mBASE_RMAT As Double = 0, mBASE_MAT As Double = 0
                If .Item("46A").Capturado Then
                    .Item("46A").Total = .Item("46A").Cap1
                Else
                    ' Single quotes in the key are doubled so the DataTable.Select filter stays a
                    ' valid string literal.
                    mCLAVE_TRABAJADOR = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                    drs = gdtINCAPACIDADESANTI.Select(mCLAVE_TRABAJADOR)
                    ' Only the first matching row is used; any further incapacity rows for the
                    ' same worker are ignored.
                    If drs.Length > 0 Then
                        With drs(0)
                            mDIAS = .Item("duracion")
                            mTIPO_INCAP = .Item("tipo")
                            mCLASIFICACION = .Item("clasificacion")
                            mBASE_40 = 0
                            mBASE_60 = 0
                            mBASE_RMAT = 0
                            mBASE_MAT = 0
                            ' For an EG incapacity whose classification starts with "2", the first
                            ' three days are removed when there are more than three. For example,
                            ' 5 days become 2, while 3 or fewer stay unchanged and are all paid.
                            If mTIPO_INCAP.Trim = "EG" AndAlso Mid(mCLASIFICACION, 1, 1) = "2" Then
                                If mDIAS > 3 Then
                                    mDIAS -= 3
                                End If
                            End If
                            ' The factor type must equal one of the listed factor types exactly.
                            If InStr(",CB,CC,CD,CE,SA,", "," & mTRABAJADOR.TipoFactor.Trim & ",") Then
                                ' For the listed factor types, an EG incapacity is split on
                                ' SueldoDiario into a 40% part and a 60% part. For example,
                                ' SueldoDiario 400 over 2 days gives 320 for 46A and 480 for 46B.
                                If mTIPO_INCAP.Trim = "EG" Then
                                    mBASE_40 = mTRABAJADOR.SueldoDiario * mDIAS * 0.4
                                    mBASE_60 = mTRABAJADOR.SueldoDiario * mDIAS * 0.6
                                    mBASE_RMAT = 0
                                    mBASE_MAT = 0
                                Else
                                    ' AT and RT pay full SueldoIntegrado per day into the 46C
                                    ' base. The POS, ENL, PRE and MAT types below pay the same way
                                    ' into 46D, and any other type leaves all four bases at zero.
                                    If mTIPO_INCAP.Trim = "AT" Or mTIPO_INCAP.Trim = "RT" Then
                                        mBASE_40 = 0
                                        mBASE_60 = 0
                                        mBASE_RMAT = mTRABAJADOR.SueldoIntegrado * mDIAS
                                        mBASE_MAT = 0
                                    End If
                                    If mTIPO_INCAP.Trim = "POS" Or mTIPO_INCAP.Trim = "ENL" Or mTIPO_INCAP.Trim = "PRE" Or mTIPO_INCAP.Trim = "MAT" Then
                                        mBASE_40 = 0
                                        mBASE_60 = 0
                                        mBASE_RMAT = 0
                                        mBASE_MAT = mTRABAJADOR.SueldoIntegrado * mDIAS
                                    End If
                                End If
                            Else
                                ' For factor types outside the list, an EG incapacity pays only
                                ' the 60% part, based on SueldoIntegrado rather than SueldoDiario,
                                ' and 46A stays zero.
                                If mTIPO_INCAP.Trim = "EG" Then
                                    mBASE_40 = 0
                                    mBASE_60 = mTRABAJADOR.SueldoIntegrado * mDIAS * 0.6
                                    mBASE_RMAT = 0
                                    mBASE_MAT = 0
                                Else
                                    ' These non-EG rules match those for the listed factor types;
                                    ' only the EG rule depends on the factor type.
                                    If mTIPO_INCAP.Trim = "AT" Or mTIPO_INCAP.Trim = "RT" Then
                                        mBASE_40 = 0
                                        mBASE_60 = 0
                                        mBASE_RMAT = mTRABAJADOR.SueldoIntegrado * mDIAS
                                        mBASE_MAT = 0
                                    End If
                                    If mTIPO_INCAP.Trim = "POS" Or mTIPO_INCAP.Trim = "ENL" Or mTIPO_INCAP.Trim = "PRE" Or mTIPO_INCAP.Trim = "MAT" Then
                                        mBASE_40 = 0
                                        mBASE_60 = 0
                                        mBASE_RMAT = 0
                                        mBASE_MAT = mTRABAJADOR.SueldoIntegrado * mDIAS
                                    End If
                                End If
                            End If
                        End With
                    End If
                    ' These totals are what p_46B, p_46C and p_46D later treat as exempt, unless
                    ' those concepts were captured.
                    .Item("46A").Total = mBASE_40
                    .Item("46B").Total = mBASE_60
                    .Item("46C").Total = mBASE_RMAT
                    .Item("46D").Total = mBASE_MAT
                End If
                ' EX46 is accumulated with +=, so running this method twice in one calculation
                ' counts 46A twice in the aggregate.
                .Item("46A").Exento = .Item("46A").Total
                .Item("46A").Gravado = 0
                .Item("EX46").Total += .Item("46A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, Total is whatever p_46A left in 46B. All of it becomes exempt and is
    ''' added to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado Then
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
    ''' Same pattern as 46B for the 46C base written by p_46A: captured Cap1 or the existing Total,
    ''' fully exempt, added to EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado Then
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
    ''' Same pattern for 46D, the base p_46A fills for the POS, ENL, PRE and MAT types.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then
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
    ''' p_46A never writes 46E, so its Total comes from the capture or from a value already present
    ''' before this call.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado Then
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
    ''' The whole Total is added to PGR1 and treated as taxed, because Exento is forced to 0 and
    ''' Gravado is Total minus Exento.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then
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
    ''' Same handling as 47: captured or existing Total, added to PGR1, fully taxed.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then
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
    ''' Same handling as 47 for 49Y: added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then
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
    ''' Same handling as 47 for 49Z: added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado Then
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
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 regardless of the Capturado flag. When all
    ''' are zero, Total keeps its earlier value. The result is added to PGR1 and is fully taxed.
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
    ''' Same handling as 47 for 50B: added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("50B").Capturado Then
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
    ''' <summary>
    ''' NOGR is assigned rather than accumulated, so it replaces any earlier NOGR value with this
    ''' concept's Total. Both Exento and Gravado are left at zero.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only sets Total from a capture; no exempt/taxed split or aggregate is touched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction counterpart of p_890Z: a captured Cap1 becomes Total, and nothing else is changed.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes deduction 51B as the extra tax caused by concepts 31 and 31A when their Reglamento
    ''' is 86. Each amount is spread to a monthly share, and the tax increase that share causes over
    ''' the month's salary is measured. The effective rate is then applied to the whole amount. A
    ''' capture of 51B bypasses the calculation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mBase_mensual As Double
                Dim mDiasDelMes As Integer
                Dim mSdoDiarioMasPropPtoBase As Double
                Dim mISPT As New CLS_IMPUESTOS
                Dim mISPT2 As New CLS_IMPUESTOS
                Dim mISPT3 As New CLS_IMPUESTOS
                Dim mCalculoDeDiferencia As Double
                Dim mBaseTotal As Double
                Dim mBase_partes_medio_ As Double
                Dim mProporcionDiferencia1y31y31A As Double
                ' The monthly base uses the actual days in the month of the period's start date.
                ' For example, a 30-day month with SueldoDiario 300 gives 9000.
                mDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mBase_mensual = mTRABAJADOR.SueldoDiario * mDiasDelMes
                mCalculoDeDiferencia = 0
                ' mISPT holds the tax on the salary base alone; it is the baseline for both
                ' differences below.
                mISPT.CalculoReglamento113SinSubsEmp_(mBase_mensual)
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("31").Reglamento = 86 Then 'PTU
                        ' For 31, only the part above EX31 is used as the base; for 31A the full
                        ' Total is used.
                        mBaseTotal = .Item("31").Total - .Item("EX31").Total
                        ' The amount is turned into a monthly share by dividing by 365 and
                        ' multiplying by 30.4. For example, 36500 gives 3040.
                        mBase_partes_medio_ = mBaseTotal / 365 * 30.4
                        mSdoDiarioMasPropPtoBase = mBase_mensual + mBase_partes_medio_
                        mISPT2.CalculoReglamento113SinSubsEmp_(mSdoDiarioMasPropPtoBase)
                        ' The tax difference over the share gives an effective rate. For example,
                        ' a difference of 608 on a 3040 share is 0.2, and 36500 × 0.2 = 7300 is
                        ' added.
                        mProporcionDiferencia1y31y31A = mISPT2.ISPT - mISPT.ISPT
                        ' The zero-share check keeps the Double division from producing NaN or
                        ' Infinity when the base is zero.
                        If mBase_partes_medio_ <> 0 Then
                            mCalculoDeDiferencia += mBaseTotal * (mProporcionDiferencia1y31y31A / mBase_partes_medio_)
                        Else
                            mCalculoDeDiferencia += 0
                        End If
                    Else
                        mCalculoDeDiferencia += 0
                    End If
                    ' mISPT2 is recalculated here, so 31A's difference is measured independently
                    ' of 31, against the same salary-only baseline.
                    If .Item("31A").Reglamento = 86 Then
                        mBaseTotal = .Item("31A").Total
                        mBase_partes_medio_ = mBaseTotal / 365 * 30.4
                        mSdoDiarioMasPropPtoBase = mBase_mensual + mBase_partes_medio_
                        mISPT2.CalculoReglamento113SinSubsEmp_(mSdoDiarioMasPropPtoBase)
                        mProporcionDiferencia1y31y31A = mISPT2.ISPT - mISPT.ISPT
                        If mBase_partes_medio_ <> 0 Then
                            mCalculoDeDiferencia += mBaseTotal * (mProporcionDiferencia1y31y31A / mBase_partes_medio_)
                        Else
                            mCalculoDeDiferencia += 0
                        End If
                    Else
                        mCalculoDeDiferencia += 0
                    End If
                    ' When neither concept has Reglamento 86, this sets 51B to 0 and overwrites
                    ' any earlier value.
                    .Item("51B").Total = mCalculoDeDiferencia
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla with the same arguments. Being
    ''' Overridable, a derived class can replace it, but the message-box error handling is lost
    ''' unless the override adds its own.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

End Class
