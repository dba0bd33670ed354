' Computes one worker's payroll earnings for a period by reading and updating entries of a shared
' concepts collection keyed by concept code, such as "27B", "30" or "PGR1". Each method sets an
' entry's Total from captured values (Cap1, Cap2, Cap3) or from a formula over day counts, the
' daily salary and the global parameters in gPARAMS02, then splits that Total into Exento and
' Gravado. Most methods also add the taxable amount to the accumulator entry PGR1 or PGR2 with +=,
' so each should run once per calculation and the caller has to reset those accumulators first.
' Day-count entries like DNOM, DVIG and DAUS are read, not written, so they must already be
' filled. Each method catches its own exceptions and shows a message box, which can leave the
' collection partly updated.
Option Strict Off
Option Explicit On

Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is not reset before the Capturado check, so when nothing is captured the entry keeps
    ''' whatever Total it already had, and that amount still goes fully taxable into PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
            .Item("PGR1").Total += .Item("27B").Total


            .Item("27B").Exento = 0
            .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Unlike 27B, Total is zeroed first, so a concept with no capture gives 0 and adds nothing to
    ''' PGR1. The same pattern is repeated for 27E, 28, 29 and 29B.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            .Item("27D").Total = 0
            If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1
            .Item("PGR1").Total += .Item("27D").Total

            .Item("27D").Exento = 0
            .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
    End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            .Item("27E").Total = 0
            If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
            .Item("PGR1").Total += .Item("27E").Total

            .Item("27E").Exento = 0
            .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
    End Try
    End Function

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            .Item("28").Total = 0
            If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
            .Item("PGR1").Total += .Item("28").Total

            .Item("28").Exento = 0
            .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' This method and p_29_OTRAS_PERCEPCIONES_ both write entry 29 and add it to PGR1, so if both
    ''' run in one calculation, PGR1 gets the amount twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            .Item("29").Total = 0
            If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
            .Item("PGR1").Total += .Item("29").Total

            .Item("29").Exento = 0
            .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_29_BONO_ : " & ex.Message)
    End Try
    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            .Item("29B").Total = 0
            If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
            .Item("PGR1").Total += .Item("29B").Total

            .Item("29B").Exento = 0
            .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' The Capturado flag is not checked: the first nonzero of Cap1, Cap2, Cap3 is used. If all
    ''' three are 0, Total keeps its earlier value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            ' Verificar Captura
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

    Catch ex As Exception : MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Year-end bonus whose exemption is reduced by the exemption already used this year, as held
    ''' in mANUALES EX30. Only the taxable excess goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

        'DETERMINA EL TOTAL
        If mCONCEPTOS.Item("30").Capturado Then
            ' In this method Cap1 is a number of days, so it is multiplied by the daily salary,
            ' while Cap2 is taken as a ready amount. For example, Cap1 = 15 with SueldoDiario =
            ' 400 gives 6000.
            If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
            Else
                mCONCEPTOS.Item("30").Total = 0
            End If
        Else

            ' With no capture, Cap1 is still read as days, so an entry with Cap1 = 0 gives a Total
            ' of 0.
            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

        End If

        'EXENCION
        Dim mEXCENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

        ' The values are compared as strings, so a cap and an accumulated amount that print the
        ' same give exactly 0, with no tiny floating-point remainder from the subtraction.
        If CStr(mEXCENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
            mEXCENTO = 0
        Else
            mEXCENTO -= mANUALES.Item("EX30").AcumuladoAnual
        End If
        ' Clamps at 0 when the exemption used so far is larger than the cap. Example: UMA_Diario
        ' 100 gives a cap of 3000; with 1000 already used, 2000 is left. A Total of 5000 then
        ' gives EX30 = 2000, PGR2 += 3000, Gravado = 3000.
        mEXCENTO = IIf(mEXCENTO <= 0, 0, mEXCENTO)

        If mCONCEPTOS.Item("30").Total > mEXCENTO Then
            mCONCEPTOS.Item("EX30").Total = mEXCENTO
            mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
            mCONCEPTOS.Item("30").Exento = mEXCENTO
            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
        Else
            ' The whole Total fits in the remaining exemption, so the amount added to PGR2 here is
            ' always 0.
            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
            mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
            mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
        End If

    Catch ex As Exception : MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Bonus variant for a payroll run. Its exemption is the full 30-day cap, not reduced by annual
    ''' accumulations. It does not add to PGR2, and mANUALES is not read.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                  ByVal mPERIODO As CLS_PERIODO,
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
        ' These With blocks are nested, so an unqualified member such as .FechaInicial, .Categoria
        ' or .IsMesFin resolves to mPERIODO, the innermost block.
        With mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO

                    'EXENCION
                    Dim mEXCENTO As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

                    Dim dias As Integer

                    Dim mQUINCENA_FIN As Integer
                    Dim mDias_Mes As Integer

                    Dim rows As DataRow()
                    Dim CantidadFactor As Double

                    ' Number of days in the period's starting month. It is needed for the 31-day
                    ' rule below.
                    mDias_Mes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                    If mCONCEPTOS.Item("30").Capturado Then
                        ' A captured Cap1 is taken here as an amount, not as days as in
                        ' p_30_AGUINALDO_.
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                        If mEXCENTO > mCONCEPTOS.Item("30").Total Then
                            mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                            mCONCEPTOS.Item("30").Gravado = 0
                        Else
                            mCONCEPTOS.Item("30").Exento = mEXCENTO
                            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mEXCENTO
                        End If
                        ' EX30 mirrors the exempt part in both branches.
                        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                    Else

                        mQUINCENA_FIN = 0
                        'validacion de transitorio.
                        If mDias_Mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mQUINCENA_FIN = 1
                        End If

                        '---  Antiguedad
                        dias = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Looks up the bonus days for this worker type and seniority. Both values
                        ' are placed inside quotes in the filter string.
                        rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & dias & "'")
                        ' With no matching row, CantidadFactor stays 0, so the bonus computes to
                        ' 0.
                        If rows.Length > 0 Then
                            CantidadFactor = CInt(rows(0)("dias_aguinaldo")) / 365
                        End If
                        ' Cap1 is overwritten with the daily factor, so after this method runs it
                        ' no longer holds a captured value.
                        mCONCEPTOS.Item("30").Cap1 = CantidadFactor
                        ' Example: dias_aguinaldo = 15 gives a factor of 15/365. With DNOM 15,
                        ' DPEND 0, one extra day and SueldoDiario 500, the result is 15/365 × 16 ×
                        ' 500 ≈ 328.77.
                        mCONCEPTOS.Item("30").Total = CantidadFactor * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mQUINCENA_FIN) * mTRABAJADOR.SueldoDiario

                        If mEXCENTO > mCONCEPTOS.Item("30").Total Then
                            mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                            mCONCEPTOS.Item("30").Gravado = 0
                        Else
                            mCONCEPTOS.Item("30").Exento = mEXCENTO
                            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mEXCENTO
                        End If
                        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                    End If

                End With
            End With
        End With

    Catch ex As Exception : MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment with an exemption of 15 days of UMA or minimum wage. That exemption
    ''' is not reduced by earlier payments in the year.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            ' With no capture, Total is kept as it was, and the exemption split below is still
            ' applied to it.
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
            End If 'Capturado

            'EXENCION
            Dim mEXCENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' Example: UMA_Diario 100 gives a cap of 1500. A Total of 2000 makes EX31 = 1500 and
            ' adds 500 to PGR2.
            If .Item("31").Total > mEXCENTO Then
                .Item("EX31").Total = mEXCENTO
                .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                .Item("31").Exento = mEXCENTO
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            Else
                .Item("EX31").Total = .Item("31").Total
                .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                .Item("31").Exento = .Item("31").Total
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            End If
        End With

    Catch ex As Exception : MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Works like 27B: there is no reset, so an entry with no capture carries its earlier Total
    ''' into PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
            .Item("PGR1").Total += .Item("31A").Total

            .Item("31A").Exento = 0
            .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Retirement gratuity from Cap1, or from Cap2 when Cap1 is 0. It is fully taxable and goes to
    ''' PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
        With mCONCEPTOS
            If mCONCEPTOS.Item("32B").Capturado Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If

            ' When the entry is not captured, its existing Total is added to PGR2 as it stands.
            .Item("PGR2").Total += .Item("32B").Total

            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        End With

    Catch ex As Exception : MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
    End Try
    End Function


    ''' <summary>
    ''' Punctuality bonus. Unlike most methods here, it does not add its result to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' The daily base is the UMA when the concept's AplicaUma is the string "SI", and the
            ' minimum wage for any other value.
            Dim SalarioMinimo As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMA_SMG As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Dnom = mCONCEPTOS("DNOM").Total
            ' Upper limit for a computed bonus: the daily base times the payroll days DNOM. A
            ' captured amount is not limited by it.
            Dim Calculo_SMG_DNOM = SalarioMinimo * Dnom

            With mCONCEPTOS.Item("40")
                'VALIDA SI TIENE CAPTURADO
                If .Capturado Then
                    'SI TIENE CAPTURADO SE HACE ESTO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If 'Captura 
                Else

                    ' Workers whose CategoriaFactor is "C" use the Cp factor. If Cp is not
                    ' positive, they use the fixed amount Cc, which is not scaled by days.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Days worked are DVIG minus DAUS. Example: base 100, Cp 0.1, DVIG 15,
                            ' DAUS 2 give 100 × 0.1 × 13 = 130.
                            .Total = SalarioMinimo * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else
                            If gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        End If
                    Else


                        ' Other workers use the Sp factor first. Otherwise Sc is taken as an
                        ' amount per 15 days and prorated over the days worked.
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = SalarioMinimo * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else
                            If gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' If neither parameter is positive, Total is not set and keeps its
                                ' earlier value. That value is then capped below.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If
                    End If

                    ' Example: with base 100 and DNOM 15, the limit is 1500, so a computed 130
                    ' stays 130.
                    If .Total >= Calculo_SMG_DNOM Then
                        .Total = Calculo_SMG_DNOM
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

    Catch ex As Exception : MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Fixed punctuality amounts by company, branch and job-code prefix. Any other worker who is
    ''' not captured keeps the entry's earlier Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
        With mCONCEPTOS
            ' Unqualified members inside this block, like .ClaveCompania and .ClavePuesto, belong
            ' to mTRABAJADOR.
            With mTRABAJADOR
                Dim inasistencia As Double
                If mCONCEPTOS.Item("40B").Capturado Then
                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                Else
                    ' Unexcused absences are absence days minus DIAST, clamped at 0. Example: DAUS
                    ' 2 and DIAST 1 give 1, which removes the bonus for company 001 below.
                    inasistencia = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    inasistencia = IIf(inasistencia < 0, 0, inasistencia)

                    If ((.ClaveCompania.Trim = "001") And ((Mid(.ClavePuesto.Trim, 1, 3) = "188"))) Then
                        mCONCEPTOS.Item("40B").Total = 300

                    End If

                    'Operaciones (M3, M4, A3, A4)
                    If ((.ClaveCompania.Trim = "001") And ((Mid(.ClavePuesto.Trim, 1, 3) = "187"))) Then
                        mCONCEPTOS.Item("40B").Total = 200

                    End If

                    ' Each prefix rule sets the amount on its own. Since one code can match at
                    ' most one of these prefixes, their order has no effect on the result.
                    If ((.ClaveCompania.Trim = "001") And ((Mid(.ClavePuesto.Trim, 1, 2) = "32"))) Then mCONCEPTOS.Item("40B").Total = 200


                    ' This check follows the amount rules, so any unexcused absence zeroes the
                    ' amount just set for company 001.
                    If ((.ClaveCompania.Trim = "001") And ((Mid(.ClavePuesto.Trim, 1, 3) = "188") Or (Mid(.ClavePuesto.Trim, 1, 2) = "32") Or Mid(.ClavePuesto.Trim, 1, 3) = "187")) Then

                        If inasistencia > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If


                    End If

                    ' The rule for company 005 comes after the absence check, so its 100 is paid
                    ' even when there are absences.
                    If (.ClaveCompania.Trim = "005") And (.ClaveSucursal.Trim = "012") And ((Mid(.ClavePuesto.Trim, 1, 3) = "188")) Then
                        mCONCEPTOS.Item("40B").Total = 100
                    End If

                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total


                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

            End With
        End With

    Catch ex As Exception : MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
    End Try
    End Function

    ''' <summary>
    ''' Attendance bonus built like p_40_PremioPuntualidad, with the same day-based cap. It also
    ''' adds nothing to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim SalarioMinimo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMA_SMG As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Dnom = mCONCEPTOS("DNOM").Total
            Dim Calculo_SMG_DNOM = SalarioMinimo * Dnom

            With mCONCEPTOS.Item("41")
                'VALIDA SI TIENE CAPTURADO
                If .Capturado Then
                    'SI TIENE CAPTURADO SE HACE ESTO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If 'Captura 

                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = SalarioMinimo * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else
                            If gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                    Else

                        ' The order here is the reverse of the punctuality bonus: the per-15-day
                        ' amount Sc is checked before the Sp factor, so Sc wins when both are
                        ' positive.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else
                            If gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = SalarioMinimo * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If

                    End If

                    ' The cap applies to every computed path, including the fixed Cc amount. For
                    ' example, Cc 2000 with base 100 and DNOM 15 is cut to 1500.
                    If .Total >= Calculo_SMG_DNOM Then
                        .Total = Calculo_SMG_DNOM
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

    Catch ex As Exception : MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
    End Try
    End Function


End Class
