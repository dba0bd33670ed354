' Computes one worker's payroll concepts, with each method reading and writing items of the
' concepts collection by their code. Most perception methods follow one pattern: a captured
' concept takes Cap1 as its Total, Total is split into Exento and Gravado, and an amount is added
' to an accumulator concept (EX46 or PGR1) or assigned to NOGR. p_46A also fills the Totals of
' 46B, 46C and 46D from the worker's incapacity row, so the other 46 methods rely on it having run
' first when their concept is not captured. Accumulators use +=, so they must start at zero before
' this pass, and running a method twice counts it twice. The deduction methods compute the 51B tax
' on PTU and delegate the table-based tax, and every method reports exceptions in a message box
' instead of passing them on.
Imports System.Windows.Forms
Imports LORVAVEX.DATOS
Imports LORVAVEX.PROCNOMINA

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills 46A through 46D from the first incapacity row for the worker, unless 46A was captured
    ''' by hand, in which case only 46A is set, from Cap1. The incapacity type and the worker's
    ''' TipoFactor decide which single amount is nonzero, and the other three are written as zero.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_COLLECTION_CONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc
                Dim mDias As Integer
                Dim mTipoIncapacidad As String
                Dim mClase As String
                Dim mfiltro As String
                Dim filas() As DataRow
                Dim mTotal As Double
                Dim mTotalEG As Double
                Dim mTotalMat As Double
                Dim mPr1xDTrabaj As Double

                Concepto = mCONCEPTOS
                Trabajador = mTRABAJADOR

                '''DETALLE DEL CONCEPTO
                If .Item("46A").Capturado = True Then
                    .Item("46A").Total = .Item("46A").Cap1
                Else
                    ' Matches rows on the worker key with surrounding spaces trimmed. Select
                    ' returns every matching row, but only the first one is read below.
                    mfiltro = "(CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim & "')"
                    filas = gdtINCAPACIDADESANTI.Select(mfiltro)
                    ' With no matching row the four locals keep their default value of 0, so 46A
                    ' through 46D are all overwritten with zero further down.
                    If filas.Length > 0 Then
                        With filas(0)
                            ' A DBNull in duracion, tipo or clasificacion makes the cast throw.
                            ' Control then jumps to the Catch, and none of the four Totals is
                            ' written.
                            mDias = CInt(.Item("duracion"))
                            mTipoIncapacidad = CStr(.Item("tipo"))
                            mClase = CStr(.Item("clasificacion"))

                            mTotal = 0
                            mTotalEG = 0
                            mTotalMat = 0
                            mPr1xDTrabaj = 0

                            ' Only EG rows whose clasificacion starts with "2" lose 3 days, and
                            ' only when more than 3 days are recorded. For example, 5 days becomes
                            ' 2, while 3 days stays 3.
                            If mTipoIncapacidad.Trim = "EG" And Mid(mClase, 1, 1) = "2" Then
                                ''''ESTA LEY PARECE SER QUE ESTA EN CONTRA DE LOS DERECHOS ADQUIRIDOS , ES PREFERIBLE EN TODOS LOS CASOS APLICAR EL PAGO ANTICIPADO
                                '''POR QUE LA SEÑORA POR PREMA O FALTA DE SEGURO SE PUEDE QUEDAR EN SU DOMICILIO ,
                                '''y en ese caso ya no tendra derecho a que le paguen los 3 días , conforme a la ley.
                                If mDias > 3 Then mDias -= 3

                            End If

                            '''''ENFERMEDADES GRAVADAS
                            If InStr(",CB,CC,CD,CE,SA,", "," & mTRABAJADOR.TipoFactor.Trim & ",") <> 0 Then
                                If mTipoIncapacidad.Trim = "EG" Then
                                    ' In this factor group EG splits SueldoDiario times days into
                                    ' 40% for 46A and 60% for 46B. For example, 300 × 5 = 1500
                                    ' gives 600 and 900.
                                    mTotal = (mTRABAJADOR.SueldoDiario * mDias) * 0.4
                                    mTotalEG = (mTRABAJADOR.SueldoDiario * mDias) * 0.6
                                    mTotalMat = 0
                                    mPr1xDTrabaj = 0
                                Else

                                    ' AT and RT pay the full SueldoIntegrado times days into 46C.
                                    ' A type that matches none of the listed codes leaves all four
                                    ' amounts at zero.
                                    If mTipoIncapacidad.Trim = "AT" Or mTipoIncapacidad.Trim = "RT" Then
                                        mTotal = 0
                                        mTotalEG = 0
                                        mTotalMat = (mTRABAJADOR.SueldoIntegrado * mDias)
                                        mPr1xDTrabaj = 0

                                    End If

                                    ' POS, ENL, PRE and MAT pay the full SueldoIntegrado times
                                    ' days into 46D, the same as in the other factor branch.
                                    If mTipoIncapacidad.Trim = "POS" Or mTipoIncapacidad.Trim = "ENL" Or mTipoIncapacidad.Trim = "PRE" Or mTipoIncapacidad.Trim = "MAT" Then
                                        mTotal = 0
                                        mTotalEG = 0
                                        mTotalMat = 0
                                        mPr1xDTrabaj = (mTRABAJADOR.SueldoIntegrado * mDias)
                                    End If


                                End If

                            Else
                                '''EG Y AT Y RT, Y MATERNIDAD 
                                If mTipoIncapacidad.Trim = "EG" Then
                                    ' Outside the listed factor types, EG pays nothing to 46A and
                                    ' 60% of SueldoIntegrado times days to 46B. For example, 400 ×
                                    ' 5 × 0.6 = 1200.
                                    mTotal = 0
                                    mTotalEG = (mTRABAJADOR.SueldoIntegrado * mDias) * 0.6
                                    mTotalMat = 0
                                    mPr1xDTrabaj = 0

                                Else

                                    If mTipoIncapacidad.Trim = "AT" Or mTipoIncapacidad.Trim = "RT" Then
                                        mTotal = 0
                                        mTotalEG = 0
                                        mTotalMat = (mTRABAJADOR.SueldoIntegrado * mDias)
                                        mPr1xDTrabaj = 0

                                    End If
                                    If mTipoIncapacidad.Trim = "POS" Or mTipoIncapacidad.Trim = "ENL" Or mTipoIncapacidad.Trim = "PRE" Or mTipoIncapacidad.Trim = "MAT" Then
                                        mTotal = 0
                                        mTotalEG = 0
                                        mTotalMat = 0
                                        mPr1xDTrabaj = (mTRABAJADOR.SueldoIntegrado * mDias)
                                    End If

                                End If

                            End If


                        End With
                    End If

                    ' These four assignments run on every non-captured pass. A hand-captured 46B,
                    ' 46C or 46D value is therefore lost here, unless that concept's own method
                    ' runs afterwards and takes Cap1 again.
                    .Item("46A").Total = mTotal
                    .Item("46B").Total = mTotalEG
                    .Item("46C").Total = mTotalMat
                    .Item("46D").Total = mPr1xDTrabaj
                End If

                ' 46A is treated as fully exempt, whether it was captured or computed, and its
                ' exempt part is added to the EX46 running total.
                .Item("46A").Exento = .Item("46A").Total
                .Item("46A").Gravado = 0

                .Item("EX46").Total += .Item("46A").Exento

            End With

        Catch ex As Exception
            ' The exception is shown and swallowed. Any concept Totals written before the failure
            ' stay as they are, and the caller gets no error.
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When 46B is not captured, its Total is whatever p_46A left in it. The whole amount is exempt
    ''' and is added to EX46.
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
    ''' Same treatment as 46B: the Total comes from p_46A unless captured, and it counts fully as
    ''' exempt toward EX46.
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
    ''' Same treatment as 46B for the amount p_46A placed in 46D: it is fully exempt and is added to
    ''' EX46.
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
    ''' p_46A does not set 46E, so without a capture its Total is whatever value the concept already
    ''' holds. It is fully exempt and is added to EX46.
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
    ''' The full Total is added to PGR1 before the split, and the concept is then marked entirely
    ''' taxable (Exento 0, Gravado equal to Total).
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
    ''' Same taxable pattern as concept 47: the Total goes into PGR1 and Gravado equals Total.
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
    ''' Same taxable pattern as concept 47, applied to 49Y.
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
    ''' Same taxable pattern as concept 47, applied to 49Z.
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
    ''' The Capturado flag is ignored here, and Total takes the first nonzero value among Cap1, Cap2
    ''' and Cap3. For example, with Cap1 = 0 and Cap2 = 150 the Total is 150. When all three are
    ''' zero, the existing Total is kept and still added to PGR1.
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
    ''' Same taxable pattern as concept 47: the Total goes into PGR1 and is entirely Gravado.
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


    ''' <summary>
    ''' NOGR is assigned rather than added to, so any earlier amount in NOGR is replaced by 56B's
    ''' Total. 56B itself counts as neither exempt nor taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

                .Item("NOGR").Total = .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0


            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This method only copies Cap1 into Total when the concept is captured. There is no
    ''' exempt/taxable split and no accumulator.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like p_890Z, this method only takes the captured Cap1 as Total for 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the 51B tax on PTU concepts 31 and 31A that are flagged with Reglamento 86, unless
    ''' 51B was captured. First it finds the tax on the monthly salary alone. For each flagged
    ''' concept it spreads the PTU to a monthly share, taxes salary plus share, and divides the
    ''' extra tax by the share to get a rate. That rate is then applied to the whole PTU.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Dim mSueldoQuincena As Double
            Dim mPTU As Double
            Dim mPTUgravable As Double
            Dim mSueldoMasPtu As Double
            Dim mDiasMes As Integer

            Dim mDifIsr_mensual As Double
            Dim mdifisr_diario As Double
            Dim mdifisr_xDiaPTu As Double

            Dim mImpuestoTrabajador As Double


            Dim iImpuestoTrabajador As New CLS_IMPUESTOS
            Dim iImpuestoTrabajadorPlusIrregular As New CLS_IMPUESTOS
            Dim iImpuestoTrabajadorPlusIrregularNeto As New CLS_IMPUESTOS


            With mCONCEPTOS
                Concepto = mCONCEPTOS

                'FORMULA PARA REGLAMENTO 86 

                mDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mSueldoQuincena = mTRABAJADOR.SueldoDiario * mDiasMes

                mImpuestoTrabajador = 0

                ' The base tax on salary alone is computed even when 51B is captured. Its ISPT is
                ' the baseline subtracted for both 31 and 31A.
                iImpuestoTrabajador.CalculoReglamento113SinSubsEmp_(mSueldoQuincena)
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = Concepto.Item("51B").Cap1
                Else
                    If .Item("31").Reglamento = 86 Then
                        mPTU = .Item("31").Total - .Item("EX31").Total
                        ' The PTU is converted to a monthly share. For example, a PTU of 3650
                        ' gives 3650 / 365 × 30.4 = 304.
                        mPTUgravable = mPTU / 365 * 30.4

                        mSueldoMasPtu = mSueldoQuincena + mPTUgravable

                        iImpuestoTrabajadorPlusIrregular.CalculoReglamento113SinSubsEmp_(mSueldoMasPtu)
                        mDifIsr_mensual = iImpuestoTrabajadorPlusIrregular.ISPT - iImpuestoTrabajador.ISPT
                        If mPTUgravable <> 0 Then
                            ' Extra tax divided by the share gives the rate. For example, an extra
                            ' tax of 30.4 on a share of 304 gives 0.1, and 0.1 × 3650 = 365 is
                            ' charged for the full PTU. A zero share is guarded so that the rate
                            ' is 0 instead of dividing by zero.
                            mdifisr_diario = mDifIsr_mensual / mPTUgravable
                        Else
                            mdifisr_diario = 0
                        End If
                        mdifisr_xDiaPTu = mdifisr_diario
                        mImpuestoTrabajador = mdifisr_xDiaPTu * mPTU
                    Else
                        ' This line initialises the sum, because the 31A result below is added
                        ' with += rather than assigned.
                        mImpuestoTrabajador = 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        mPTU = .Item("31A").Total
                        mPTUgravable = mPTU / 365 * 30.4

                        mSueldoMasPtu = mSueldoQuincena + mPTUgravable

                        iImpuestoTrabajadorPlusIrregular.CalculoReglamento113SinSubsEmp_(mSueldoMasPtu)
                        mDifIsr_mensual = iImpuestoTrabajadorPlusIrregular.ISPT - iImpuestoTrabajador.ISPT
                        If mPTUgravable <> 0 Then
                            mdifisr_diario = mDifIsr_mensual / mPTUgravable
                        Else
                            mdifisr_diario = 0
                        End If
                        mdifisr_xDiaPTu = mdifisr_diario
                        ' When both 31 and 31A are flagged, 51B is the sum of the two separately
                        ' computed taxes, each measured against the same salary-only baseline.
                        mImpuestoTrabajador += mdifisr_xDiaPTu * mPTU
                    End If

                    .Item("51B").Total = mImpuestoTrabajador

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Delegates the whole table-based tax calculation to CalculaISRNominaSegunTabla. The method is
    ''' Overridable, so a derived class can replace it, and any exception is shown rather than
    ''' passed on.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

End Class
