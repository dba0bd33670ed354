' Payroll formulas for one worker's perception concepts, from 44Z through 56B, plus 890Z and the
' deduction 590Z, all working on a concept collection keyed by code. Most methods follow one
' pattern: when the concept is marked as captured, Cap1 becomes Total; Total is then split into
' Exento and Gravado, and is added into an accumulator concept such as PGR1, PSGR or EX46. Shared
' state is the mCONCEPTOS collection plus the globals gPARAMS02 and gdtINCAPACIDADESANTI. Call
' order matters: p_44Z reads and then zeroes 44, 44A and 28, and p_46A writes the 46B–46D totals
' that their own methods later split. Accumulators use +=, so each method must run only once per
' calculation. Any exception is shown in a message box, and the collection is left partly updated.
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Merges several settlement concepts into 44Z, either from a captured amount or from the sum
    ''' of 44, 44A and 28, and then clears those sources so the amount appears only once.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If (.Item("44Z").Capturado) Then

                    ' Takes the first non-zero of Cap1, Cap2 and Cap3. If all three are zero,
                    ' Total keeps whatever value it already had.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else
                    ' Example: with 44 = 1000, 44A = 200 and 28 = 50, 44Z becomes 1250.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                End If
                ' Zeroing the sources after the merge stops the same money from being reported
                ' both under them and under 44Z. This runs in the captured branch too, so captured
                ' 44Z also discards any 44, 44A and 28 amounts.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Computes food vouchers (45) and its exempt part (49 and EX49), capped by a 30-day exempt
    ''' limit and by the exempt amount still unused this month. Any excess over the exempt part is
    ''' added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim vTOTAL As Double
        Dim vFALTAS_ACUMULADO As Double
        Dim vPORCENTAJE As Double
        Dim vMONTO As Double
        Dim vACUMULADO_DVIG_X_VM As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            With mCONCEPTOS
                With mANUALES

                    '   CALCULO DE EXENTOS
                    Dim vEXENTOS_UMA As Double = CDbl(IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim vEXENTOS_UMA_MENSUAL As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    ' SE LE MULTIPLICA POR 30
                    vEXENTOS_UMA = vEXENTOS_UMA * 30
                    vEXENTOS_UMA_MENSUAL = vEXENTOS_UMA_MENSUAL * 30

                    ' Inside the inner With block, .Item refers to mANUALES, so EX49 here is the
                    ' exempt amount already accumulated this month. Example: cap 3000 minus 2000
                    ' already used leaves 1000.
                    vEXENTOS_UMA_MENSUAL = vEXENTOS_UMA_MENSUAL - .Item("EX49").AcumuladoMensual

                    ' Clamped to zero so that a month already over the cap yields no exempt amount
                    ' rather than a negative one.
                    vEXENTOS_UMA_MENSUAL = CDbl(IIf(vEXENTOS_UMA_MENSUAL <= 0, 0, vEXENTOS_UMA_MENSUAL))

                    ' Captured path: vMONTO is Cap1 and the exempt part is the smaller of Cap1 and
                    ' the remaining monthly cap. Only the monthly cap applies here, not the 30-day
                    ' one.
                    If mCONCEPTOS.Item("45").Capturado Then

                        vMONTO = mCONCEPTOS.Item("45").Cap1

                        If vMONTO > vEXENTOS_UMA_MENSUAL Then
                            vTOTAL = vEXENTOS_UMA_MENSUAL
                        Else
                            vTOTAL = vMONTO
                        End If
                    Else

                        ' Day counts come from the current period's DVIG, DVAC and DFXV totals.
                        vACUMULADO_DVIG_X_VM = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DFXV").Total

                        ' Days for the same concepts already accumulated this month, read from
                        ' mANUALES.
                        vFALTAS_ACUMULADO = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DFXV").AcumuladoMensual

                        vMONTO = 0
                        mCONCEPTOS.Item("45").Total = 0

                        ' For categories starting with "S", and for "Q" in the period that opens
                        ' the month, the accumulated days are ignored and only the current
                        ' period's days count.
                        If Mid(mPERIODO_.Categoria, 1, 1) = "S" Or (Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesInicio) Then
                            vFALTAS_ACUMULADO = 0
                        End If

                        vPORCENTAJE = 0
                        ' The first letter of the trimmed worker type picks the percentage: "S"
                        ' uses ValesDespensaSp, and anything else uses ValesDespensaCp.
                        If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                            vPORCENTAJE = gPARAMS02.ValesDespensaSp
                        Else
                            vPORCENTAJE = gPARAMS02.ValesDespensaCp
                        End If

                        ' Example: daily salary 500, with 15 current days plus 0 accumulated, at
                        ' 0.1 gives 750.
                        vMONTO = mTRABAJADOR_.SueldoDiario * (vACUMULADO_DVIG_X_VM + vFALTAS_ACUMULADO) * vPORCENTAJE

                        ' The gross amount is first capped at the 30-day value. The exempt part
                        ' (vTOTAL) is then capped again by what remains of the monthly cap, so
                        ' vTOTAL never exceeds vMONTO on this path.
                        If vMONTO > vEXENTOS_UMA Then
                            vMONTO = vEXENTOS_UMA
                        End If


                        If vMONTO > vEXENTOS_UMA_MENSUAL Then
                            vTOTAL = vEXENTOS_UMA_MENSUAL
                        Else
                            vTOTAL = vMONTO
                        End If
                    End If

                End With


                ' Nothing is written when vMONTO is zero. On the calculated path 45 was already
                ' zeroed above. On the captured path a zero Cap1 leaves 45 as it was.
                If vMONTO > 0 Then

                    ' After the inner With ends, .Item refers to mCONCEPTOS again.
                    .Item("45").Total = vMONTO

                    .Item("49").Total = vTOTAL
                    .Item("49").Exento = vTOTAL
                    .Item("EX49").Total = vTOTAL
                    ' PSGR receives only the taxable excess. Example: captured 1500 with 1000 of
                    ' monthly cap left gives an exempt part of 1000 and adds 500 to PSGR.
                    .Item("PSGR").Total += (.Item("45").Total - .Item("49").Exento)

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 45A is taken whole as taxable. Exento is left untouched, and no accumulator is
    ''' updated.
    ''' </summary>
    Public Function p_45A_ValesDespensaEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                    .Item("45A").Gravado = .Item("45A").Total
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_45A_ValesDespensaEspecial : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 45B is taken whole as exempt. Gravado is left untouched.
    ''' </summary>
    Public Function p_45B_ValesEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("45B").Capturado Then
                    .Item("45B").Total = .Item("45B").Cap1
                    .Item("45B").Exento = .Item("45B").Total
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_45B_ValesEspecial : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Disability subsidy 46 is computed only when the Subsidio_Incap parameter is non-zero. That
    ''' parameter also decides whether the amount is taxable or exempt.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    ' Cap1 holds days paid at 40% of the daily salary, Cap2 holds days at the full
                    ' daily salary, and Cap3 holds a direct amount. Example: daily salary 400 with
                    ' Cap1 = 3 gives 480.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1

                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Value 1 makes the whole amount taxable and 2 makes it exempt. Any other
                    ' non-zero value leaves Exento and Gravado unchanged.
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
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Splits a disability absence into four concepts: 46A (exempt 40%), 46B (60%), 46C (work-risk)
    ''' and 46D (maternity). It works from the worker's first row in gdtINCAPACIDADESANTI, unless
    ''' 46A is captured, in which case only 46A is set from Cap1.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mINCAPACIDADES_ANTI_ROW() As DataRow
        Dim vDURACION As Integer
        Dim vTIPO, vCAUSANTE As String
        Dim vWhere As String
        Dim vEXENTO_35 As Double
        Dim vGRAVADO_35 As Double
        Dim vCOMPE_15 As Double
        Dim vCOMPE_50 As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
            '&& Pago de Subsidios Incapacidad
            '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
            If mCONCEPTOS_.Item("46A").Capturado Then
                mCONCEPTOS_.Item("46A").Total = mCONCEPTOS_.Item("46A").Cap1
            Else

                ' The filter matches the trimmed worker key. Only the first matching row, index 0,
                ' is used.
                vWhere = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim & "')"
                mINCAPACIDADES_ANTI_ROW = gdtINCAPACIDADESANTI.Select(vWhere)
                If mINCAPACIDADES_ANTI_ROW.Length > 0 Then
                    Dim DrINCAPACIDADANTI As DataRow = mINCAPACIDADES_ANTI_ROW(0)

                    '    ' Recupera Datos del Query
                    vDURACION = CInt(DrINCAPACIDADANTI.Item("duracion"))
                    vTIPO = CStr(DrINCAPACIDADANTI.Item("tipo"))
                    vCAUSANTE = CStr(DrINCAPACIDADANTI.Item("clasificacion"))

                    vEXENTO_35 = 0
                    vGRAVADO_35 = 0
                    vCOMPE_15 = 0
                    vCOMPE_50 = 0

                    ' For EG records whose classification starts with "2", 3 days are subtracted
                    ' when the duration exceeds 3. Example: 10 days become 7, while 3 days stay 3.
                    If vTIPO.Trim = "EG" Then
                        If Mid(vCAUSANTE, 1, 1) = "2" Then
                            'Se paga directo del IMSS
                            If vDURACION > 3 Then vDURACION = vDURACION - 3
                        End If
                    End If

                    '    ' Buscar si el Trabajador esta en Base Sindical
                    If InStr(",CB,CC,CD,CE,SA,", "," & mTRABAJADOR_.TipoFactor.Trim & ",") Then
                        ' El trabajador está dentro del sindicato
                        If vTIPO.Trim = "EG" Then

                            ' Union EG case, based on the daily salary. Example: 300 × 7 days
                            ' gives 840 to 46A (40%) and 1260 to 46B (60%).
                            vEXENTO_35 = mTRABAJADOR_.SueldoDiario * vDURACION * 0.4
                            vGRAVADO_35 = mTRABAJADOR_.SueldoDiario * vDURACION * 0.6

                            vCOMPE_15 = 0
                            vCOMPE_50 = 0

                        Else
                            ' AT and RT pay the full integrated salary per day into 46C, and
                            ' maternity types pay the same into 46D. A type matching none of the
                            ' branches leaves all four amounts at zero.
                            If vTIPO.Trim = "AT" Or vTIPO.Trim = "RT" Then
                                vEXENTO_35 = 0
                                vGRAVADO_35 = 0

                                ' Solo aplica cuando el Motivo = AT o RT
                                vCOMPE_15 = mTRABAJADOR_.SueldoIntegrado * vDURACION
                                vCOMPE_50 = 0
                            End If
                            '          ' Materno
                            If vTIPO.Trim = "POS" Or vTIPO.Trim = "ENL" Or vTIPO.Trim = "PRE" Or vTIPO.Trim = "MAT" Then
                                vEXENTO_35 = 0
                                vGRAVADO_35 = 0

                                vCOMPE_15 = 0
                                vCOMPE_50 = mTRABAJADOR_.SueldoIntegrado * vDURACION
                            End If

                        End If
                    Else

                        ' Non-union EG puts nothing in 46A and puts 60% of the integrated salary,
                        ' not the daily salary, into 46B.
                        If vTIPO.Trim = "EG" Then

                            vEXENTO_35 = 0
                            vGRAVADO_35 = mTRABAJADOR_.SueldoIntegrado * vDURACION * 0.6

                            vCOMPE_15 = 0
                            vCOMPE_50 = 0

                        Else
                            If vTIPO.Trim = "AT" Or vTIPO.Trim = "RT" Then
                                vEXENTO_35 = 0
                                vGRAVADO_35 = 0

                                ' Solo aplica cuando el Motivo = AT o RT
                                vCOMPE_15 = mTRABAJADOR_.SueldoIntegrado * vDURACION
                                vCOMPE_50 = 0
                            End If
                            '          ' Materno
                            If vTIPO.Trim = "POS" Or vTIPO.Trim = "ENL" Or vTIPO.Trim = "PRE" Or vTIPO.Trim = "MAT" Then
                                vEXENTO_35 = 0
                                vGRAVADO_35 = 0

                                vCOMPE_15 = 0
                                vCOMPE_50 = mTRABAJADOR_.SueldoIntegrado * vDURACION
                            End If
                        End If
                    End If
                End If

                ' These are written even when no row was found, so all four concepts then become
                ' zero and any earlier totals are overwritten.
                mCONCEPTOS_.Item("46A").Total = vEXENTO_35
                mCONCEPTOS_.Item("46B").Total = vGRAVADO_35
                mCONCEPTOS_.Item("46C").Total = vCOMPE_15
                mCONCEPTOS_.Item("46D").Total = vCOMPE_50
            End If

            ' 46A is always fully exempt, so Gravado works out to zero. Its total is added to the
            ' EX46 accumulator.
            mCONCEPTOS_.Item("46A").Exento = mCONCEPTOS_.Item("46A").Total
            mCONCEPTOS_.Item("46A").Gravado = mCONCEPTOS_.Item("46A").Total - mCONCEPTOS_.Item("46A").Exento

            mCONCEPTOS_.Item("EX46").Total += mCONCEPTOS_.Item("46A").Total

        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' When 46B is not captured, its Total is the one set by p_46A, so this method must run after
    ''' p_46A. The whole amount is exempt and is added to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = .Item("46B").Total - .Item("46B").Exento


                .Item("EX46").Total += .Item("46B").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same pattern as 46B: a captured Cap1, or else the work-risk amount set by p_46A, is treated
    ''' as fully exempt and added to EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("46C").Capturado Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If

                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = .Item("46C").Total - .Item("46C").Exento


                .Item("EX46").Total += .Item("46C").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same pattern for the maternity amount from p_46A. It is fully exempt and added to EX46.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("46D").Capturado Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If

                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = .Item("46D").Total - .Item("46D").Exento


                .Item("EX46").Total += .Item("46D").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' 46E has no calculated source in these formulas, so it is non-zero only when captured or
    ''' preset. It is fully exempt and added to EX46.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS
                If .Item("46E").Capturado Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If

                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = .Item("46E").Total - .Item("46E").Exento


                .Item("EX46").Total += .Item("46E").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds Total to PGR1 whether or not it was captured, and then treats the whole amount as
    ''' taxable.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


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
    ''' Same pattern as 47: the total goes into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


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
    ''' Same pattern: the savings fund settlement is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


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
    ''' Same pattern: the savings fund interest is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Ignores the Capturado flag and takes the first non-zero of Cap1, Cap2 and Cap3. If all are
    ''' zero, the prior Total is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same pattern as 47: a captured Cap1 becomes Total, which is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Same selection as p_50: the first non-zero Cap value wins regardless of Capturado, and the
    ''' result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3

                End If

                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 890Z is copied from Cap1, with no exempt/taxable split and no accumulator.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Deduction counterpart of 890Z. A captured Cap1 becomes Total, and nothing else is changed.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

End Class
