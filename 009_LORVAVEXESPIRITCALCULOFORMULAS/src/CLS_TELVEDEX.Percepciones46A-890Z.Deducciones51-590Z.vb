' Computes a worker's payroll concept amounts: incapacity perceptions 46A–46E, taxable perceptions
' 47–50B, an Infonavit refund, two captured adjustments and the 51B and table-based tax
' deductions. Each method works on the shared concept collection and looks entries up by code.
' None of them returns a value, so results pass from method to method only through that
' collection, and several methods add into the EX46 and PGR1 entries. p_46A splits one incapacity
' record across the totals of 46A–46D, so it has to run before the 46B–46D methods, which only
' apply captured overrides and post exempt amounts. Exceptions are caught per method and shown in
' a message box, and values written before the failure stay in place.
Imports Procesos_Nomina.Logic
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.HERRAMIENTA

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

#Region "CLS_TELVEDEX"

    ''' <summary>
    ''' Splits the worker's incapacity into four totals. A captured 46A overrides only 46A.
    ''' Otherwise the first matching row of the prior-incapacity table supplies duration, type and
    ''' classification, and the amount is spread across 46A and 46B (EG shares), 46C (AT/RT) and 46D
    ''' (POS/ENL/PRE/MAT). When no row matches, all four totals are set to zero.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Const cero_dias As Double = 0
        ' These four shares go to 46A, 46B, 46C and 46D in that order. As locals they start at
        ' zero, and zero is what gets posted when no row is found.
        Dim ParteEg As Double
        Dim ParteAt As Double
        Dim ParteSaldosInfonavit As Double
        Dim ParteSaneamientoInfonavit As Double
        Try
            With mCONCEPTOS
                ' A captured amount wins and the table is not read. 46B–46D are then left to their
                ' own methods.
                If .Item("46A").Capturado = True Then
                    .Item("46A").Total = .Item("46A").Cap1
                Else
                    ' Builds a DataTable.Select expression that matches the worker's trimmed key
                    ' exactly.
                    Dim Filtro As String = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "')"
                    Dim rows_IncapacidadAnterior() As DataRow = MOD_TABLAS.gdtINCAPACIDADESANTI.Select(Filtro)
                    ' Only the first matching row is used; any further rows for the same worker
                    ' are ignored.
                    If rows_IncapacidadAnterior.Length > 0 Then

                        '=========================================
                        ' Deben quitarse los primeros 3 dias
                        ' de Goce por enfermedad, si se pagan
                        ' 3 dias de inmediato hay que 
                        ' restarselo a la columna duracion
                        ' y cambiar y ver si aplica el 100%
                        '=========================================
                        Dim IncapacidadAnterior As DataRow = rows_IncapacidadAnterior(0)
                        ' The row values are converted directly to Integer and String, so a DBNull
                        ' in any of these columns throws and lands in the catch below.
                        Dim iDuracion As Integer = IncapacidadAnterior.Item("duracion")
                        Dim sTipo As String = IncapacidadAnterior.Item("tipo")
                        Dim sClasificacion As String = IncapacidadAnterior.Item("clasificacion")
                        ' Shares are reset for this record. A type not named in the branches below
                        ' leaves all four at zero.
                        ParteEg = 0
                        ParteAt = 0
                        ParteSaldosInfonavit = 0
                        ParteSaneamientoInfonavit = 0

                        ' Only EG records whose classification starts with "2" lose three days,
                        ' and only when more than three days remain. For example, a duration of 10
                        ' becomes 7, while 3 stays 3. An empty classification never matches.
                        If sTipo.Trim = "EG" AndAlso Mid(sClasificacion, 1, 1) = "2" Then
                            If iDuracion > 3 Then
                                iDuracion -= 3
                            End If
                        End If

                        ' InStr returns a position, so any non-zero result counts as a match
                        ' against this comma-joined list. Both sides are wrapped in commas so
                        ' only a whole code matches.
                        If InStr(",CB,CC,CD,CE,SA,", "," & mTRABAJADOR.TipoFactor.Trim & ",") > 0 Then
                            ' For the listed factor codes, EG is split on the daily salary. With
                            ' SueldoDiario 500 and 7 days, 46A gets 500*7*0.4 = 1400 and 46B gets
                            ' 500*7*0.6 = 2100.
                            If sTipo.Trim = "EG" Then
                                ParteEg = mTRABAJADOR.SueldoDiario * iDuracion * 0.4

                                ParteAt = mTRABAJADOR.SueldoDiario * iDuracion * 0.6

                                ParteSaldosInfonavit = cero_dias
                                ParteSaneamientoInfonavit = cero_dias
                            Else
                                ' AT and RT put the full integrated-salary amount into 46C; for
                                ' example, SueldoIntegrado 600 for 5 days gives 3000.
                                If sTipo.Trim = "AT" Or _
                                    sTipo.Trim = "RT" Then
                                    ParteEg = cero_dias
                                    ParteAt = cero_dias
                                    ParteSaldosInfonavit = mTRABAJADOR.SueldoIntegrado * iDuracion
                                    ParteSaneamientoInfonavit = cero_dias
                                End If

                                ' POS, ENL, PRE and MAT put the full integrated-salary amount into
                                ' 46D instead. The type checks are separate Ifs, but their codes
                                ' do not overlap, so at most one applies.
                                If sTipo.Trim = "POS" Or _
                                    sTipo.Trim = "ENL" Or _
                                    sTipo.Trim = "PRE" Or _
                                    sTipo.Trim = "MAT" Then
                                    ParteEg = cero_dias
                                    ParteAt = cero_dias
                                    ParteSaldosInfonavit = cero_dias
                                    ParteSaneamientoInfonavit = mTRABAJADOR.SueldoIntegrado * iDuracion
                                End If
                            End If
                        Else
                            ' Outside the listed factor codes, EG pays only the 60% share, and on
                            ' the integrated salary rather than the daily one. SueldoIntegrado 600
                            ' for 7 days gives 46B = 2520 and 46A = 0.
                            If sTipo.Trim = "EG" Then
                                ParteEg = cero_dias
                                ParteAt = mTRABAJADOR.SueldoIntegrado * iDuracion * 0.6
                                ParteSaldosInfonavit = cero_dias
                                ParteSaneamientoInfonavit = cero_dias
                            Else
                                ' AT/RT and the maternity-type codes are handled the same way as
                                ' in the branch above.
                                If sTipo.Trim = "AT" Or _
                                    sTipo.Trim = "RT" Then
                                    ParteEg = cero_dias
                                    ParteAt = cero_dias
                                    ParteSaldosInfonavit = mTRABAJADOR.SueldoIntegrado * iDuracion
                                    ParteSaneamientoInfonavit = cero_dias
                                End If

                                If sTipo.Trim = "POS" Or _
                                    sTipo.Trim = "ENL" Or _
                                    sTipo.Trim = "PRE" Or _
                                    sTipo.Trim = "MAT" Then
                                    ParteEg = cero_dias
                                    ParteAt = cero_dias
                                    ParteSaldosInfonavit = cero_dias
                                    ParteSaneamientoInfonavit = mTRABAJADOR.SueldoIntegrado * iDuracion
                                End If
                            End If
                        End If
                    End If

                    ' The totals are assigned rather than added. This is where 46B–46D get the
                    ' values their own methods later post.
                    .Item("46A").Total = ParteEg
                    .Item("46B").Total = ParteAt
                    .Item("46C").Total = ParteSaldosInfonavit
                    .Item("46D").Total = ParteSaneamientoInfonavit
                End If
                '*****************
                .Item("46A").Exento = .Item("46A").Total
                .Item("46A").Gravado = 0.0
                .Item("EX46").Total += .Item("46A").Exento
            End With
        Catch ex As Exception
            ' The error is reported and swallowed; concepts already written keep their values.
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a captured override to 46B, otherwise keeps the total p_46A wrote. It then marks the
    ''' whole amount exempt and adds it to EX46. The next three methods repeat this pattern for
    ''' their own codes.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado = True Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                '*****************
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0.0
                .Item("EX46").Total += .Item("46B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Posts the AT/RT share that p_46A placed in 46C, or a captured override, as fully exempt.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado = True Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                '*****************
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0.0
                .Item("EX46").Total += .Item("46C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Posts the 46D share that p_46A set for POS/ENL/PRE/MAT records, or a captured override, as
    ''' fully exempt.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado = True Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                '*****************
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0.0
                .Item("EX46").Total += .Item("46D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_46A never fills 46E, so the total posted here is either the captured amount or whatever
    ''' the entry already held.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado = True Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If
                '*****************
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0.0
                .Item("EX46").Total += .Item("46E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxable perception. A captured amount replaces the total, and the total is added to PGR1.
    ''' With exempt fixed at zero, the whole total becomes taxable. 48, 49Y, 49Z and 50B follow the
    ''' same steps.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("47").Capturado = True Then
                    .Item("47").Total = .Item("47").Cap1
                End If
                '*****************
                .Item("PGR1").Total += .Item("47").Total
                .Item("47").Exento = 0.0
                ' With Exento at zero this equals the total; an 800 total gives 800 taxable.
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-override and fully taxable PGR1 posting, applied to 48.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("48").Capturado = True Then
                    .Item("48").Total = .Item("48").Cap1
                End If
                '*****************
                .Item("PGR1").Total += .Item("48").Total
                .Item("48").Exento = 0.0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable posting, applied to 49Y.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado = True Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
                '*****************
                .Item("PGR1").Total += .Item("49Y").Total
                .Item("49Y").Exento = 0.0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable posting, applied to 49Z.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado = True Then
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If
                '*****************
                .Item("PGR1").Total += .Item("49Z").Total
                .Item("49Z").Exento = 0.0
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; Cap1 0, Cap2 150
    ''' and Cap3 200 give 150. If all three are zero, the existing total stays and is still added to
    ''' PGR1 and posted as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-override and fully taxable PGR1 posting as 47, applied to 50B.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("50B").Capturado = True Then
                    .Item("50B").Total = .Item("50B").Cap1
                End If

                .Item("PGR1").Total += .Item("50B").Total
                .Item("50B").Exento = 0.0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The refund is kept out of both the exempt and the taxable parts. NOGR is assigned rather
    ''' than added, so after this runs it holds only 56B's total and loses anything put there
    ''' earlier.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0.0
                .Item("56B").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only copies a captured adjustment into the total. No exempt/taxable split or accumulator is
    ''' touched, so an uncaptured 890Z keeps its existing total.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Deduction counterpart of 890Z, with the same captured-only behaviour.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Computes deduction 51B as the extra tax caused by items 31 and 31A when their Reglamento is
    ''' 86. Each amount is turned into a monthly portion (amount / 365 * 30.4). Tax is computed on
    ''' the month's salary with and without that portion, and the difference divided by the portion
    ''' gives a rate applied to the full amount. A captured 51B replaces the whole calculation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim sd_imss As Double
        Dim dias_mes As Integer

        Dim ISPT_MENOS_EXENTO_96 As Double
        Dim SueldoDiario As Double
        Dim ISPT_SD As Double
        Dim TasaISPT As Double

        Dim ISPT_32A As Double
        Dim TasaISPT_Nomina As Double

        Dim objIMPUESTOS As New CLS_IMPUESTOS
        Dim objIMPUESTOS_31 As New CLS_IMPUESTOS
        Dim objIMPUESTOS_31A As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' The day count comes from the month of the period's start date. For example,
                ' SueldoDiario 500 in a 31-day month gives sd_imss 15500, a monthly figure.
                dias_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                sd_imss = mTRABAJADOR.SueldoDiario * dias_mes

                TasaISPT_Nomina = 0.0

                ' Base tax on the month's salary alone. Each Reglamento-86 branch subtracts it,
                ' and it is computed even when 51B is captured.
                objIMPUESTOS.CalculoReglamento113SinSubsEmp_(sd_imss)

                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' For 31, only the non-exempt part counts: Total 10000 and EX31 2000 give
                    ' 8000, a monthly portion of 8000/365*30.4 ≈ 666.30. If the tax on 15500 +
                    ' 666.30 exceeds the base tax by 199.89, the rate is 0.30 and 51B gains 2400.
                    If .Item("31").Reglamento = 86 Then
                        ISPT_MENOS_EXENTO_96 = .Item("31").Total - .Item("EX31").Total
                        ISPT_32A = ISPT_MENOS_EXENTO_96 / 365 * 30.4
                        SueldoDiario = sd_imss + ISPT_32A
                        objIMPUESTOS_31.CalculoReglamento113SinSubsEmp_(SueldoDiario)
                        ISPT_SD = objIMPUESTOS_31.ISPT - objIMPUESTOS.ISPT

                        ' A zero portion, from a zero or fully exempt amount, would mean dividing
                        ' by zero, so it adds nothing.
                        If ISPT_32A <> 0 Then
                            TasaISPT = ISPT_SD / ISPT_32A
                            TasaISPT_Nomina += ISPT_MENOS_EXENTO_96 * TasaISPT
                        Else
                            TasaISPT_Nomina += 0.0
                        End If
                    Else
                        TasaISPT_Nomina += 0.0
                    End If

                    ' 31A uses its full total with no exempt offset. objIMPUESTOS_31 is reused, so
                    ' its ISPT now holds this second calculation.
                    If .Item("31A").Reglamento = 86 Then
                        ISPT_MENOS_EXENTO_96 = .Item("31A").Total
                        ISPT_32A = ISPT_MENOS_EXENTO_96 / 365 * 30.4
                        SueldoDiario = sd_imss + ISPT_32A
                        objIMPUESTOS_31.CalculoReglamento113SinSubsEmp_(SueldoDiario)
                        ISPT_SD = objIMPUESTOS_31.ISPT - objIMPUESTOS.ISPT

                        If ISPT_32A <> 0 Then
                            TasaISPT = ISPT_SD / ISPT_32A
                            TasaISPT_Nomina += ISPT_MENOS_EXENTO_96 * TasaISPT
                        Else
                            TasaISPT_Nomina += 0.0
                        End If
                    Else
                        TasaISPT_Nomina += 0.0
                    End If
                    ' 51B is the sum of both contributions, and zero when neither concept uses
                    ' Reglamento 86.
                    .Item("51B").Total = TasaISPT_Nomina
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole table-based tax calculation for this worker and period to MOD_FUNCIONES.
    ''' Because the method is Overridable, a derived class can replace it. Any error raised there is
    ''' shown here rather than passed on.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

#End Region

End Class
