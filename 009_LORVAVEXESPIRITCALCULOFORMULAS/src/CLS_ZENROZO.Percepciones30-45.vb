' Computes several payroll concepts for one worker and period. Each method reads and writes
' entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code. A method takes its Total
' either from captured values (Cap1 to Cap3 when Capturado is set) or from formulas over day-count
' concepts, the worker's salary and gPARAMS02 settings. It then splits that Total into Exento and
' Gravado against a limit built from UMA_Diario or SalarioMinimoDf. Exempt amounts are copied into
' EX-prefixed companion concepts, and non-exempt remainders are added with += to running totals
' PGR2 or PSGR, so a second call in the same run adds twice. p_44Z sums and then zeroes the totals
' of 44, 44A and 28I, so it has to run after them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Interface

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO



    ''' <summary>
    ''' Sets concept 30's Total and splits it against a 30-day limit that is reduced by the year's
    ''' accumulated EX30, so the exemption is shared across all payments in the year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' When captured, Cap1 counts days paid at SueldoDiario and takes precedence. Cap2 is
            ' used as a ready amount only when Cap1 is zero, and both zero gives 0.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' The uncaptured path also multiplies Cap1 by SueldoDiario, so the result depends
                ' on whatever day count Cap1 already holds; a zero Cap1 gives 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The limit is 30 daily units: UMA_Diario when Exento_UMA is set, SalarioMinimoDf
            ' otherwise.
            Dim mLIMITE_EX As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'ACUMULADO EXENTO 
            mLIMITE_EX -= mANUALES.Item("EX30").AcumuladoAnual
            ' Example: with UMA_Diario 100 the limit is 3000, and 1000 already accumulated in EX30
            ' leaves 2000. An accumulated 3500 would give -500, which is clamped to 0 so the whole
            ' amount is non-exempt.
            mLIMITE_EX = IIf(mLIMITE_EX < 0, 0, mLIMITE_EX)

            If mLIMITE_EX = 0 Then mLIMITE_EX = 0

            ' Example: Total 5000 against a remaining limit of 2000 sets EX30 and Exento to 2000
            ' and Gravado to 3000, and PGR2 grows by 3000.
            If mCONCEPTOS.Item("30").Total > mLIMITE_EX Then
                mCONCEPTOS.Item("EX30").Total = mLIMITE_EX
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mLIMITE_EX
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the limit everything is exempt, Gravado ends at 0 and PGR2 receives a
                ' zero increment.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            ' Errors are only reported, so fields written before the failure keep their values and
            ' the caller carries on.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike p_30, an uncaptured concept 31 keeps the Total it already has. Its limit is 15 daily
    ''' units and is not reduced by anything exempted earlier in the year.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("31").Capturado = True Then
                    ' The first nonzero of Cap1, Cap2 and Cap3 wins, and each is taken as an
                    ' amount, not days.
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                ' Example: UMA_Diario 100 gives 1500. Total 2000 yields EX31 1500, Gravado 500 and
                ' PGR2 up by 500, while Total 1200 is entirely exempt.
                Dim mLIMITE_EX As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > mLIMITE_EX Then
                    .Item("EX31").Total = mLIMITE_EX
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mLIMITE_EX
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40 as a per-day or prorated fixed award, applied only in month-start or
    ''' bimester-start periods and capped by DNOM days. Any DIASF or DIASR day voids it, and
    ''' whatever results is recorded as fully Gravado.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mLIMITE_EX As Double
        Dim mDIAS_BASE As Double
        Dim mDIAS_PAGAR As Double
        Dim mEXENTO_LIMITE As Double
        Dim mDIAS_VIGENTES As Double
        Dim mNUMERO_DIAS As Double

        Try

            With mCONCEPTOS.Item("40")


                Dim Trabajador As CLS_TRABAJADorC = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO

                Dim MP_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MS_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mLIMITE_EX = MP_UMA
                mDIAS_BASE = mCONCEPTOS.Item("DNOM").Total
                ' The cap is MP_UMA times DNOM days, e.g. 100 × 7 = 700.
                mEXENTO_LIMITE = MP_UMA * mDIAS_BASE

                ' A captured Cap1 skips the exclusion list, the cap and the DIASF/DIASR check.
                If .Capturado = True Then
                    .Total = .Cap1
                Else

                    'BUSCA TRABAJADOR QUE NO PAGAN PREMIO DE PUNTUALIDAD
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                    'DIAS PAGAR POR CONTRATO
                    With mCONCEPTOS
                        ' The exclusion check above wraps the worker's Clave in commas, so
                        ' Trab_p_punt needs commas at both ends for its first and last entries to
                        ' match. A listed worker exits early with Total, Exento and Gravado
                        ' untouched. Days are DVIG+SEPD+DPEND, minus DAUS only when PagoVigencia
                        ' is "NO", e.g. 7+0+0-2 = 5.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mDIAS_VIGENTES = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        Else
                            mDIAS_VIGENTES = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        End If

                    End With
                    ' The divisor used to prorate fixed amounts comes from the first letter of
                    ' Categoria: Q gives 15, S gives 7, anything else uses the period's Dias.
                    If Mid(mPERIODO1.Categoria, 1, 1) = "Q" Then
                        mNUMERO_DIAS = 15
                    ElseIf Mid(mPERIODO1.Categoria, 1, 1) = "S" Then
                        mNUMERO_DIAS = 7
                    Else
                        mNUMERO_DIAS = mPERIODO1.Dias
                    End If
                    'CALCULO DE PREMIO DE PUNTUALIDA POR DIAS CONTRATADO
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category C is paid only in month-start periods. The per-day factor Cp
                        ' (multiplied by MP_UMA) wins over the fixed Cc, which is prorated: Cc 700
                        ' in a weekly period with 5 days gives 700/7×5 = 500. If neither factor is
                        ' positive, or the period is not a start period, Total keeps its prior
                        ' value.
                        If mPERIODO1.IsMesInicio = True Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = MP_UMA * gPARAMS02.PremioPuntualidadCp * mDIAS_VIGENTES
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc / mNUMERO_DIAS * mDIAS_VIGENTES
                            End If
                        End If
                    Else
                        ' Other categories are paid only in bimester-start periods, checking the
                        ' per-day Sp before the fixed Sc.
                        If mPERIODO1.IsBimestreInicio = True Then
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = MP_UMA * gPARAMS02.PremioPuntualidadSp * mDIAS_VIGENTES
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / mNUMERO_DIAS * mDIAS_VIGENTES
                            End If

                        End If
                    End If

                    ' Example: 500 stays under a cap of 700, while 900 would be cut to 700.
                    If .Total >= mEXENTO_LIMITE Then .Total = mEXENTO_LIMITE

                    ' Days in DIASF or DIASR zero the award even after capping.
                    If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASR").Total <> 0 Then
                        .Total = 0
                    End If


                End If
                ' The whole award is Gravado.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 41 much like p_40, with three differences. Total is reset to 0 first, there
    ''' is no month or bimester gate, and the award is paid only when every absence-type day count
    ''' is zero.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mLIMITE_EX As Double
        Dim mDIAS_BASE As Double
        Dim mDIAS_PAGAR As Double
        Dim mEXENTO_LIMITE As Double
        Dim mDIAS_VIGENTES As Double
        Dim mNUMERO_DIAS As Double

        Try

            With mCONCEPTOS.Item("41")


                Dim Trabajador As CLS_TRABAJADorC = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO

                Dim MP_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MS_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mLIMITE_EX = MP_UMA
                mDIAS_BASE = mCONCEPTOS.Item("DNOM").Total
                mEXENTO_LIMITE = MP_UMA * mDIAS_BASE

                If .Capturado = True Then
                    .Total = .Cap1
                Else

                    'BUSCA TRABAJADOR QUE NO PAGAN PREMIO DE ASISTENCIA
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                    'DIAS PAGAR POR CONTRATO
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' These are the same day rules as p_40: DAUS is subtracted only when
                        ' PagoVigencia is "NO".
                        mDIAS_VIGENTES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                    Else
                        mDIAS_VIGENTES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                    End If



                    ' The divisor is 15 for Q periods, 7 for S periods, and the period's Dias
                    ' otherwise.
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        mNUMERO_DIAS = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        mNUMERO_DIAS = 7
                    Else
                        mNUMERO_DIAS = mPERIODO.Dias
                    End If
                    ' The reset makes a worker with any DAUS, DVAC, DINCAP, DIASM or DIAST day end
                    ' at 0 instead of keeping an older Total.
                    .Total = 0
                    'CALCULO DE PREMIO DE ASISTENCIA POR DIAS CONTRATADO
                    If mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total = 0 Then
                        ' Category C uses the per-day Cp (× MP_UMA × days) first, then the fixed
                        ' Cc prorated by the divisor.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = MP_UMA * gPARAMS02.PremioAsistenciaCp * mDIAS_VIGENTES
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc / mNUMERO_DIAS * mDIAS_VIGENTES
                            End If
                        Else
                            ' Other categories check the fixed Sc before the per-day Sp, the
                            ' reverse of p_40's order, so when both are configured Sc is used.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / mNUMERO_DIAS * mDIAS_VIGENTES
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = MP_UMA * gPARAMS02.PremioAsistenciaSp * mDIAS_VIGENTES
                            End If
                        End If
                        ' The DNOM-based cap applies only inside the award branch. A captured Cap1
                        ' is never capped.
                        If .Total >= mEXENTO_LIMITE Then .Total = mEXENTO_LIMITE
                    End If



                End If
                ' The whole amount is Gravado.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 into concept 41A only when it is captured and the period starts a month.
    ''' Otherwise Total keeps whatever it held and is still treated as fully Gravado.
    ''' </summary>
    Public Function p_41A_PremioAsistenciaMensual(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("41A")

                Dim mPERIODO1 As CLS_PERIODO = mPERIODO


                If .Capturado = True And mPERIODO1.IsMesInicio = True Then
                    .Total = .Cap1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PremioAsistenciaMensual : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 42 from Cap1 or from SueldoDiario × days × fund rate. With MOD_CALCULO "F"
    ''' and IsFiniquito off, it is zeroed instead. The exempt part is bounded by a monthly limit
    ''' less EX42's monthly accumulation; EX42 receives it and PSGR the rest.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            , ByVal MOD_CALCULO As String)

        Dim mFondoCp As Double
        Dim mGravable As Double
        Dim mEXENTO_LIMITE As Double
        Dim mEXENTO_LIMITE_FA As Double
        Dim mDIAS_VAC As Double
        Dim mDIAS_FA As Double
        Dim mDIAS_BASE As Double

        'DIAS SEGUN VIGENCIA
        Dim mDIAS_VIGENTES As Double
        Dim mDIAS_INCAPACIDADES As Double = 0
        Dim mDIAS_AUS As Double = 0
        Dim mDIAS_PAGAR As Double
        Dim mINCIDENCIA_PTU As Double


        Try

            With mPERIODO

                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mLIMITEUMA_MENSUAL As Double
                        Dim mUMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mLIMITEUMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        mDIAS_VAC = .Item("DVAC").Total
                        ' In "F" mode vacation days drop out of both the prorated limit and the
                        ' day count below.
                        If MOD_CALCULO = "F" Then
                            mDIAS_VAC = 0
                        End If
                        ' (mUMA×30)×10×0.13 equals 39 × mUMA, spread per day as 1/30 over DNOM +
                        ' vacation + SEPD + DPEND + DIASO. Example: mUMA 100 gives 3900, or 130
                        ' per day, so 15 days give 1950.
                        mLIMITEUMA_MENSUAL = (mUMA * 30) * 10 * 0.13
                        mLIMITEUMA_MENSUAL = (mLIMITEUMA_MENSUAL / 30) * (.Item("DNOM").Total + mDIAS_VAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The second limit uses the Exento_UMA choice with the same 39-unit
                        ' factor, minus EX42's AcumuladoMensual, floored at 0. Example: 3900 -
                        ' 1000 = 2900.
                        mLIMITEUMA = (mLIMITEUMA * 30) * 10 * 0.13

                        mLIMITEUMA -= mANUALES.Item("EX42").AcumuladoMensual
                        mLIMITEUMA = IIf(mLIMITEUMA <= 0, 0, mLIMITEUMA)

                        Dim mDIAS_MES As Integer = mPERIODO.Dias
                        ' A captured Cap1 is the amount. Its exemption is min(Cap1, mLIMITEUMA),
                        ' and the prorated cap is not applied.
                        If mCONCEPTOS.Item("42").Capturado = True Then

                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            mGravable = mCONCEPTOS.Item("42").Total
                            If mGravable > mLIMITEUMA Then
                                .Item("42").Exento = mLIMITEUMA
                            Else
                                .Item("42").Exento = mGravable
                            End If

                            ' A settlement run for a concept not flagged IsFiniquito wipes the
                            ' captured values and clears Capturado, so Total and Exento end at 0.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mGravable = 0
                                .Item("42").Exento = mGravable
                                mCONCEPTOS.Item("42").Cap1 = mGravable
                                mCONCEPTOS.Item("42").Cap2 = mGravable
                                mCONCEPTOS.Item("42").Cap3 = mGravable
                                mCONCEPTOS.Item("42").Total = mGravable
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                        Else

                            ' Department and position exclusions use comma-wrapped keys like the
                            ' award lists. An excluded worker exits leaving 42, EX42 and PSGR
                            ' unchanged.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                            mDIAS_VIGENTES = .Item("DVIG").Total + mDIAS_VAC + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Credited days are vacation + DIASC + DPEND + SEPD, and absences are
                            ' DAUS net of DIASO. Final days are DVIG + credited - absences,
                            ' floored at 0: DVIG 15, DAUS 2 and DIASO 1 give 14.
                            mDIAS_INCAPACIDADES = mDIAS_VAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total


                            mDIAS_AUS = .Item("DAUS").Total - .Item("DIASO").Total

                            mDIAS_VIGENTES = .Item("DVIG").Total + mDIAS_INCAPACIDADES - mDIAS_AUS

                            If mDIAS_VIGENTES <= 0 Then mDIAS_VIGENTES = 0

                            ' A TipoTrabajador starting with S selects FondoAhorroSp; anything
                            ' else selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mFondoCp = gPARAMS02.FondoAhorroSp
                            Else
                                mFondoCp = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: 500 × 14 × 0.13 = 910.
                            mGravable = mTRABAJADOR.SueldoDiario * mDIAS_VIGENTES * mFondoCp

                            ' In this path Cap1 stores the day count, not the amount.
                            .Item("42").Cap1 = mDIAS_VIGENTES


                            ' The settlement reset leaves mGravable at 0, so both caps below yield
                            ' an Exento of 0.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mGravable = 0
                                mCONCEPTOS.Item("42").Cap1 = mGravable
                                mCONCEPTOS.Item("42").Cap2 = mGravable
                                mCONCEPTOS.Item("42").Cap3 = mGravable
                                mCONCEPTOS.Item("42").Total = mGravable
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The amount itself is cut to the prorated limit, and that cut value
                            ' becomes Total. The exempt part is then bounded by the remaining
                            ' monthly limit. Example: 910 stays under 1950; with 2900 remaining it
                            ' is all exempt, and with 500 remaining Exento is 500 and PSGR grows
                            ' by 410.
                            If mGravable > mLIMITEUMA_MENSUAL Then
                                mGravable = mLIMITEUMA_MENSUAL
                            End If
                            If mGravable > mLIMITEUMA Then
                                .Item("42").Exento = mLIMITEUMA
                            Else
                                .Item("42").Exento = mGravable
                            End If
                        End If

                        ' Both branches store mGravable as Total, so any capping above is kept.
                        .Item("42").Total = mGravable

                        .Item("EX42").Total = .Item("42").Exento

                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 44 from the first nonzero captured Cap, or else from the "54" balance's Saldo.
    ''' The whole amount is exempt and is added into EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")

                If .Capturado = True Then


                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without a "54" balance, Total keeps its prior value, and that value is still
                    ' counted as exempt below.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                .Exento = .Total
                .Gravado = 0

                ' EX44 uses +=, so it collects both 44 and 44A, and repeating the call counts the
                ' amount again.
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44 for concept 44A, taking the "54A" balance, and it also adds into EX44 rather
    ''' than a separate concept.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44A")

                If .Capturado = True Then


                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                .Exento = .Total
                .Gravado = 0

                mCONCEPTOS.Item("EX44").Total += .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 44Z sums 44, 44A and 28I unless captured, then zeroes their Totals. It therefore has
    ''' to follow their calculations, and a second call would find them at zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The first nonzero Cap wins. There is no fallback here, so when all three are
                ' zero Total stays as it was.
                If .Item("44Z").Capturado Then

                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else
                    'SUME LOS CONCEPTOS
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28I").Total
                End If
                ' LIMPARLO AGORA QUE esta concepto lo gravo para que dewjre proporcionaL
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28I").Total = 0


                ' Only the three source Totals are cleared; their Exento values and EX44 stay as
                ' set. 44Z itself carries neither Exento nor Gravado.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Computes concept 45's voucher amount and records its exempt part on concepts 49 and EX49,
    ''' adding the remainder to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADorC, ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADoR1 As CLS_TRABAJADorC = mTRABAJADOR
            Dim mCONCEPTONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            With mCONCEPTONS
                Dim mDIAS_PAGAR As Double


                'DETERMINA DIAS A PAGAR POR TIPO DE CONTRATO
                Dim mDIAS_VIGENTES As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' DETERMINA DIAS SI ENTRA EN LA MITAD DEL MES 
                mDIAS_VIGENTES -= .Item("DAUS").Total - .Item("DIASO").Total

                ' Days start as DVIG+DVAC+SEPD+DPEND-(DAUS-DIASO). A hire date inside the period
                ' replaces them with calendar days from hire to FechaFinal inclusive, discarding
                ' the absence adjustment; hired on the 10th with the period ending on the 15th
                ' gives 6.
                If mTRABAJADoR1.FechaIngreso >= mPERIODO1.FechaInicial And mTRABAJADoR1.FechaIngreso <= mPERIODO1.FechaFinal Then
                    mDIAS_VIGENTES = DateDiff(DateInterval.Day, mTRABAJADoR1.FechaIngreso, mPERIODO1.FechaFinal) + 1

                End If

                'DETERMINA DIAS PAGAR ACUMULADO sin dia de aguinaldo

                Dim mDIAS_PAGAR_ACUMULADO As Double = mACUMULADOS.Item("DVIG").AcumuladoMensual + mACUMULADOS.Item("DVAC").AcumuladoMensual + mACUMULADOS.Item("SEPD").AcumuladoMensual + mACUMULADOS.Item("DPEND").AcumuladoMensual

                mDIAS_PAGAR_ACUMULADO -= mACUMULADOS.Item("DAUS").AcumuladoMensual - mACUMULADOS.Item("DIASO").AcumuladoMensual

                'NUMERO DE DIAS DEL MES
                Dim mDIAS_MESANT = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))


                'UMA
                Dim mLIMITE_EX_DIARIO As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'TOPE UMA OPTIMO
                Dim mLIMITE_EX_OPTIMO_DIARIO As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'calcula el gravable por diar
                Dim mGRAVABLE_DIARIO As Double = mLIMITE_EX_DIARIO * (15 + mCONCEPTOS.Item("DPEND").Total)

                ' The automatic amount is capped at the daily value × (15 + DPEND), e.g. 100 × 15
                ' = 1500. The monthly exempt limit is the Exento_UMA daily value × 30, reduced by
                ' EX49's AcumuladoMensual and floored at 0, e.g. 3000 - 2000 = 1000.
                Dim mLIMITE_EXENTO_MENSUAL As Double = mLIMITE_EX_OPTIMO_DIARIO * 30

                ' limpiamos el limite exento con el aculumado 
                mLIMITE_EXENTO_MENSUAL -= mANUALES.Item("EX49").AcumuladoMensual

                'si el limite pagado es negativo

                mLIMITE_EXENTO_MENSUAL = IIf(mLIMITE_EXENTO_MENSUAL <= 0, 0, mLIMITE_EXENTO_MENSUAL)
                'CALCULO DE VALES DE DESPENSA

                Dim mCapturadoVales, mLimite As Double
                ' With these defaults, an uncaptured worker outside category S gets 0 vouchers and
                ' 0 exempt.
                mCapturadoVales = 0
                Dim mFONACOT_VSM As Double

                ' A captured Cap1 faces only the monthly exempt limit, not the 15-day cap.
                If mCONCEPTOS.Item("45").Capturado Then
                    mCapturadoVales = mCONCEPTOS.Item("45").Cap1

                    If mCapturadoVales > mLIMITE_EXENTO_MENSUAL Then
                        mLimite = mLIMITE_EXENTO_MENSUAL
                    Else
                        mLimite = mCapturadoVales
                    End If

                Else
                    ' Only category S is computed automatically.
                    If mTRABAJADoR1.CategoriaFactor.Trim = "S" Then

                        mFONACOT_VSM = gPARAMS02.ValesDespensaSp


                        ' Example: 400 × 15 × 0.4 = 2400, cut to 1500, with 1000 of it exempt.
                        mCapturadoVales = (mTRABAJADoR1.SueldoDiario * mDIAS_VIGENTES) * mFONACOT_VSM


                        If mCapturadoVales > mGRAVABLE_DIARIO Then mCapturadoVales = mGRAVABLE_DIARIO
                        If mCapturadoVales > mLIMITE_EXENTO_MENSUAL Then
                            mLimite = mLIMITE_EXENTO_MENSUAL
                        Else
                            mLimite = mCapturadoVales
                        End If

                    End If

                End If

                ' Concept 45 gets the amount, while its exempt part goes to 49 and EX49, and PSGR
                ' grows by the difference, e.g. 1500 - 1000 = 500. Concept 45's own Exento and
                ' Gravado are not set here.
                mCONCEPTOS.Item("45").Total = mCapturadoVales
                mCONCEPTOS.Item("49").Total = mLimite
                mCONCEPTOS.Item("49").Exento = mLimite
                mCONCEPTOS.Item("EX49").Total = mLimite
                mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("49").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
