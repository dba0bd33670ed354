' Computes payroll perception concepts for one worker and one period by reading and writing
' entries of a concept collection keyed by string codes. Each method sets its concept's Total
' either from captured values (the first nonzero of Cap1/Cap2/Cap3) or from a rule built on worker
' fields, the global gPARAMS02 settings and other concepts. It then splits the Total into Exento
' and Gravado, and most methods add the taxable part to the PGR1 or PGR2 accumulators. The methods
' read concepts such as DNOM, DPEND, DVIG, DAUS, DIAST and 40B, so those must hold their values
' before these run. An exception only shows a message box, which can leave the collection partly
' updated.
Imports Espirit_INVERT.MOD_INVERT_BD
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Total comes from the first nonzero of Cap1, Cap2 and Cap3, whether or not the concept is
    ''' marked Capturado. If all three are zero, Total keeps whatever value it already had. The
    ''' whole amount is taxable and goes to PGR1; for example, Cap1 = 0 and Cap2 = 500 gives Total
    ''' 500, PGR1 +500 and Gravado 500.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ERR As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ERR.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 is a number of days multiplied by SueldoDiario, while captured Cap2 is taken
    ''' as a ready amount. When the concept is not captured, Cap1 is always multiplied by the daily
    ''' wage.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exemption is 30 minimum wages less what was already exempted this year. For
            ' example, a minimum wage of 200 gives 6000; with 4000 accumulated in EX30, 2000
            ' remains.
            Dim mEX30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            mEX30 -= mANUALES.Item("EX30").AcumuladoAnual
            ' Floors the remainder at zero, so an annual cap that is already used up yields no
            ' exemption instead of a negative one.
            mEX30 = IIf((mEX30 < 0), 0, mEX30)
            ' Continuing the example, a Total of 5000 exceeds 2000, so EX30 = 2000, PGR2 grows by
            ' 3000 and Gravado = 3000. A Total of 1500 would be fully exempt and add 0 to PGR2.
            If mCONCEPTOS.Item("30").Total > mEX30 Then
                mCONCEPTOS.Item("EX30").Total = mEX30
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEX30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ERR As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ERR.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 here is used directly as the amount. This method
    ''' sets only Total and Cap1; it leaves Exento, Gravado, EX30 and the PGR accumulators
    ''' untouched.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO


                    ' The day count of the month holding the period start is used only to detect
                    ' 31-day months for the extra bonus day.
                    Dim mNUM_DIASxMES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mVACACIONES As Double

                    If mCONCEPTOS.Item("30").Capturado Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1

                    Else

                        Dim mBONOFIN As Integer = 0
                        ' One extra day is paid only when all five conditions hold: a 31-day
                        ' month, a category starting with Q, a month-end period, a worker type
                        ' starting with C, and PagoConfianza enabled. Because the operator is And,
                        ' every condition is evaluated.
                        If mNUM_DIASxMES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mBONOFIN = 1
                        End If

                        ' Completed years plus one. Entering in December with a period ending
                        ' the next January gives 0 + 1 = 1.
                        Dim mANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Apostrophes in the worker type are doubled so the value can sit inside
                        ' the DataTable.Select string literal. Seniority is compared as a quoted
                        ' value.
                        Dim mFILTER As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIG & "'")
                        ' When no row matches, mVACACIONES stays 0, so Total becomes 0 and Cap1 is
                        ' set to 0.
                        If mFILTER.Length > 0 Then
                            ' Only the first matching row is used. CInt rounds dias_aguinaldo
                            ' before it is divided by 365, which gives a per-day factor.
                            mVACACIONES = CInt(mFILTER(0)("dias_aguinaldo")) / 365
                        End If

                        ' Cap1 is overwritten with the per-day factor, so later reads of concept
                        ' 30's Cap1 see this factor rather than a captured value.
                        mCONCEPTOS.Item("30").Cap1 = mVACACIONES
                        ' For example, with dias_aguinaldo 15 the factor is 15/365 ≈ 0.0411. With
                        ' DNOM 15, DPEND 0 and a bonus of 1, that gives 16 × 0.0411 ≈ 0.658 days.
                        ' At a SueldoDiario of 300, Total ≈ 197.26.
                        mCONCEPTOS.Item("30").Total = (mVACACIONES * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mBONOFIN)) * mTRABAJADOR.SueldoDiario
                    End If


                End With
            End With
        Catch ERR As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ERR.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is not captured, Total keeps the value it already had.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS



                        If .Item("31").Capturado Then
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
                        ' The exemption is a flat 15 minimum wages per call, with no annual
                        ' accumulation subtracted, unlike concept 30. For example, a minimum wage
                        ' of 200 gives 3000, so a Total of 4000 yields EX31 3000, PGR2 +1000 and
                        ' Gravado 1000.
                        Dim mEXPTU As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("31").Total > mEXPTU Then
                            .Item("EX31").Total = mEXPTU
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mEXPTU
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If

                    End With
                End With
            End With
        Catch ERR As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ERR.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured value replaces Total; otherwise the prior Total stays. The whole amount is
    ''' taxable and accumulates into PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1

                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ERR As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ERR.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is preferred over Cap2, and Cap3 is ignored. Unlike the other fully taxable concepts
    ''' here, this amount accumulates into PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With

        Catch ERR As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ERR.Message)
        End Try
    End Function
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim mSALMIN As Double = gPARAMS02.SalarioMinimoDf
                Dim mSALMINGR As Double = gPARAMS02.SalarioMinimoZona
                Dim mINTEGRADO As Double = mCONCEPTOS.Item("DNOM").Total
                ' This product is used as an upper limit on Total, not as an exemption, since
                ' Exento is still set to 0. For example, a SalarioMinimoDf of 200 with DNOM 15
                ' gives a ceiling of 3000.
                Dim mEXPUNTUAL As Double = (mSALMIN * mINTEGRADO)

                With mCONCEPTOS.Item("40")

                    If .Capturado Then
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
                        ' Category C uses the Cp per-day factor, falling back to the flat Cc
                        ' amount. Other categories use the Sp factor, falling back to Sc/15 per
                        ' day. Days paid are DVIG minus DAUS, so a minimum wage of 200, Cp 0.1,
                        ' DVIG 15 and DAUS 1 gives 200 × 0.1 × 14 = 280. If neither parameter is
                        ' positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = mSALMIN * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                            'Sueldos
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mSALMIN * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                    End If
                    ' Company 007 workers of type COC get nothing, even when a value was captured.
                    If mTRABAJADOR.ClaveCompania.Trim = "007" And mTRABAJADOR.TipoTrabajador.Trim = "COC" Then
                        .Total = 0
                    End If
                    ' The ceiling also applies to captured values. The result is not added to any
                    ' PGR accumulator.
                    If .Total >= mEXPUNTUAL Then
                        .Total = mEXPUNTUAL
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ERR As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ERR.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                If mCONCEPTOS.Item("40B").Capturado Then
                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                Else

                    '**** PARA SACAR EL FALTANTE DE DIAS---
                    Dim FALTANTE As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    FALTANTE = IIf(FALTANTE < 0, 0, FALTANTE)

                    '**** PREMIO PUNTUALIDAD ESPECIAL A ****
                    If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                        mCONCEPTOS.Item("40B").Total = 300
                    End If

                    If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                        mCONCEPTOS.Item("40B").Total = 200
                    End If

                    If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                        mCONCEPTOS.Item("40B").Total = 200
                    End If

                    If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 7) = "0122187" Then
                        mCONCEPTOS.Item("40B").Total = 200
                    End If

                    ' Any missing day cancels the company 001 premium. The check is repeated
                    ' across all four prefixes so it covers exactly the keys assigned above.
                    ' AndAlso short-circuits only between the two grouped tests.
                    If (.ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187" Or Mid(.ClavePuesto.Trim, 1, 7) = "0122187")) AndAlso (FALTANTE > 0) Then
                        mCONCEPTOS.Item("40B").Total = 0
                    End If


                    'CEDIS
                    If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                        mCONCEPTOS.Item("40B").Total = 100
                    End If


                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

            End With
        Catch ERR As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ERR.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same rules as p_40_PremioPuntualidad, with one difference: for categories
    ''' other than C, the Sc per-period amount is checked before the Sp per-day factor. The order
    ''' therefore matters when both parameters are positive.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim mSALMIN As Double = gPARAMS02.SalarioMinimoDf
                Dim mSALMINGR As Double = gPARAMS02.SalarioMinimoZona
                Dim mINTEGRADO As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mEXPUNTUAL As Double = (mSALMIN * mINTEGRADO)

                With mCONCEPTOS.Item("41")

                    If .Capturado Then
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
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mSALMIN * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                            'Sueldos
                        Else

                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mSALMIN * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "007" And mTRABAJADOR.TipoTrabajador.Trim = "COC" Then
                        .Total = 0
                    End If
                    ' The ceiling is SalarioMinimoDf times DNOM, and the concept is left out of
                    ' the PGR accumulators.
                    If .Total >= mEXPUNTUAL Then
                        .Total = mEXPUNTUAL
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ERR As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ERR.Message)
        End Try
    End Function
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                ' Here Cap2 takes precedence over Cap1, the reverse of the other concepts. A
                ' non-captured concept keeps its prior Total.
                If mCONCEPTOS.Item("41A").Capturado Then
                    If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                    Else
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                    End If
                End If

                'PREMIO CEDIS
                If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                        mCONCEPTOS.Item("41A").Total += 100
                    End If
                    If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                        mCONCEPTOS.Item("41A").Total += 150
                    End If
                    If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or Mid(.ClavePuesto.Trim, 5, 3) = "616" Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                        mCONCEPTOS.Item("41A").Total += 80
                    End If
                End If

                ' Concept 53E mirrors the final 41A amount, including any bonus.
                mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total

                mCONCEPTOS.Item("41A").Exento = 0
                mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

            End With
        Catch ERR As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ERR.Message)
        End Try
    End Function
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                ' For company 005, branch 005, the amount is copied from 40B's Cap1, which is the
                ' captured input rather than 40B's computed Total. Other workers who are not
                ' captured keep the prior Total.
                If mCONCEPTOS.Item("41B").Capturado Then
                    mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1

                Else
                    If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                    End If

                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total
                mCONCEPTOS.Item("41B").Exento = 0
                mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento

            End With
        Catch ERR As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ERR.Message)
        End Try
    End Function
End Class
