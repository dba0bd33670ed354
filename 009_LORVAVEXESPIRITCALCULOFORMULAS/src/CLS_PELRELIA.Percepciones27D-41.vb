' Computes a group of payroll perception concepts for one worker in one period. Each method reads
' the captured values (Capturado, Cap1 to Cap3) of its concept in the concept collection and
' writes Total, Exento and Gravado back to that same entry. Most methods also add to shared
' accumulator entries with +=: PGR1 for fully taxable amounts and PGR2 for the taxable part of
' concepts that have an exempt limit, so running a method twice in a period counts its amount
' twice. Exempt limits and rates come from gPARAMS02, using either the daily UMA or the minimum
' wage. Some methods read day counts (DNOM, DPEND, DVIG, DAUS, DIAST) that must already be filled
' in. Any exception is shown in a message box and then swallowed, and the functions return no
' value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELRELIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Total is cleared first, then set to Cap1 only when the concept was captured, so an
    ''' uncaptured concept contributes 0. The whole amount is taxable (Exento 0, Gravado = Total)
    ''' and is added to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                ' PGR1 gets the amount after Total has been settled, including the 0 case, so the
                ' accumulator always reflects this concept's final value.
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as p_27D_AYUDA_TRANSPORTE_, for key 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as p_27D_AYUDA_TRANSPORTE_, for key 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as p_27D_AYUDA_TRANSPORTE_, for key 29. p_29_OTRAS_PERCEPCIONES_ also
    ''' writes entry 29 and adds it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as p_27D_AYUDA_TRANSPORTE_, for key 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Works on entry 29 but ignores Capturado: Total takes the first non-zero of Cap1, Cap2 and
    ''' Cap3. If all three are 0, Total is not cleared, so it keeps whatever value it already held,
    ''' and that value is added to PGR1.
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
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus, limited by an exempt amount that is reduced by what was already exempted
    ''' this year (mANUALES entry EX30). Only the taxable excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Aguinaldo proporcional a los dias que levaba el Trabajador
        Try
            ' When captured, Cap1 means days (multiplied by SueldoDiario), Cap2 means a direct
            ' amount, and neither gives 0. When not captured, Cap1 is still read as days.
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
            Dim mdobleDiasAguinaldoExento As Double
            ' The exempt limit is 30 days of the daily UMA when Exento_UMA is set, otherwise 30
            ' days of the minimum wage.
            mdobleDiasAguinaldoExento = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)  'Salaraio Minimo(Exento de impuestos)
            ' The two values are compared through their string forms, so an annual accumulation
            ' that prints the same as the limit leaves no exemption. Otherwise the accumulated
            ' amount is subtracted.
            If CStr(mdobleDiasAguinaldoExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mdobleDiasAguinaldoExento = 0
            Else
                mdobleDiasAguinaldoExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A negative remainder (more already exempted than the limit) is clamped to 0, so
            ' everything this period becomes taxable.
            mdobleDiasAguinaldoExento = IIf(mdobleDiasAguinaldoExento <= 0, 0, mdobleDiasAguinaldoExento)


            ' Example: limit 3000, already exempted 1000, so 2000 remains. A Total of 2500 gives
            ' Exento and EX30 of 2000, Gravado 500, and PGR2 += 500. A Total of 1500 falls to the
            ' Else branch, becomes fully exempt, and adds 0 to PGR2.
            If mCONCEPTOS.Item("30").Total > mdobleDiasAguinaldoExento Then
                mCONCEPTOS.Item("EX30").Total = mdobleDiasAguinaldoExento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mdobleDiasAguinaldoExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Bonus computed per payroll period. Unlike p_30_AGUINALDO_, the 30-day exempt limit is
    ''' applied in full each period with no annual deduction, and nothing is added to PGR2. Only
    ''' EX30 receives the exempt part.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Aguinaldo proporcional a los dias del Periodo de Nómina
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim mFactor As Double
                        Dim mdobleDiasAguinaldoExento As Double
                        mdobleDiasAguinaldoExento = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                        Dim mdiasmes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        If mCONCEPTOS.Item("30").Capturado Then
                            ' Here a captured Cap1 is a direct amount, not a number of days.
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ' When the limit exceeds Total, everything is exempt. When Total
                            ' reaches or passes the limit, exactly the limit is exempt and the
                            ' rest is taxable.
                            If mdobleDiasAguinaldoExento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = mdobleDiasAguinaldoExento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mdobleDiasAguinaldoExento
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            Dim mDia_Pago_Confianza As Integer = 0
                            ' An extra paid day is added only when all of these hold: the period's
                            ' month has 31 days, the period category starts with Q, the period is
                            ' the month's last, the worker type starts with C, and
                            ' gPARAMS02.PagoConfianza is on.
                            If mdiasmes = 31 And _
                               Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And _
                               Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
                                gPARAMS02.PagoConfianza = True Then mDia_Pago_Confianza = 1

                            ' DateDiff by year counts calendar-year boundaries crossed, not full
                            ' years. A worker who joined in December 2020 gets 1 + 1 = 2 on a
                            ' period ending in January 2021.
                            Dim mAniovigentes As Integer = DateDiff(DateInterval.Year, (mTRABAJADOR.FechaIngreso), (mPERIODO.FechaFinal)) + 1
                            Dim DiasAguinaldoE() As DataRow

                            ' Quotes in the worker type are doubled so the DataTable.Select filter
                            ' string stays well formed. The seniority is compared as text.
                            DiasAguinaldoE = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAniovigentes & "'")
                            ' If no row matches, mFactor stays 0, so the computed Total is 0 and
                            ' fully exempt.
                            If DiasAguinaldoE.Length > 0 Then
                                mFactor = CInt(DiasAguinaldoE(0).Item("dias_aguinaldo")) / 365
                            End If
                            ' Cap1 is overwritten with the factor, so anything reading Cap1
                            ' afterwards sees the daily bonus fraction rather than a captured
                            ' value.
                            mCONCEPTOS.Item("30").Cap1 = mFactor
                            ' Example: with 15 bonus days, the factor is 15/365 ≈ 0.0411. With
                            ' DNOM 15, DPEND 0, no extra day and SueldoDiario 500, Total = 0.0411
                            ' × 15 × 500 ≈ 308.22.
                            mCONCEPTOS.Item("30").Total = (mFactor * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mDia_Pago_Confianza)) * (mTRABAJADOR.SueldoDiario)
                            If mdobleDiasAguinaldoExento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = mdobleDiasAguinaldoExento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mdobleDiasAguinaldoExento
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment with an exempt limit of 15 days of UMA or minimum wage. The taxable
    ''' excess goes to PGR2 and the exempt part to EX31.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured values take the first non-zero of Cap1, Cap2 and Cap3, or 0. When not
                ' captured, Total is left as it already was.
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
                Dim mdblDiasPTU As Double
                mdblDiasPTU = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Example: with a daily base of 100 the limit is 1500. A Total of 2000 gives
                ' Exento 1500, Gravado 500, and PGR2 += 500. Any Total at or below 1500 is fully
                ' exempt.
                If .Item("31").Total > mdblDiasPTU Then
                    .Item("EX31").Total = mdblDiasPTU
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mdblDiasPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message())
        End Try

    End Function


    ''' <summary>
    ''' Total is not cleared beforehand, so an uncaptured concept keeps its previous Total, which is
    ''' still added to PGR1. The whole amount is taxable.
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
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Captured values use Cap1, then Cap2; Cap3 is not consulted. The full amount is taxable but
    ''' accumulates into PGR2 rather than PGR1.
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
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus. A captured value is used as is; otherwise the bonus is derived from
    ''' gPARAMS02 rates and the worker's category and then capped. The result is fully taxable and
    ''' is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' AplicaUma = "SI" selects the daily UMA as the base; any other value selects the
            ' minimum wage.
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim II As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
            ' The cap equals one base-day amount per payroll day (DNOM).
            Dim mPremioAsistencia As Double = mUMA * mDiasNomina
            With mCONCEPTOS.Item("40")
                ' The cap below applies only to computed amounts, so a captured amount can exceed
                ' it.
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
                    ' Category C uses the proportional rate Cp if it is positive, otherwise the
                    ' fixed amount Cc. Other categories use Sp, otherwise Sc spread over 15 days.
                    ' If no rate is positive, Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: base 100, Cp 0.1, DVIG 15, DAUS 1 gives 100 × 0.1 × 14 =
                            ' 140, under the cap of 100 × 15 = 1500.
                            .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as an amount for 15 days, so it is prorated by days in
                            ' force minus absences.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))

                        End If
                    End If
                    ' A computed Total at or above the cap is replaced by the cap.
                    If .Total >= mPremioAsistencia Then .Total = mPremioAsistencia
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Second punctuality bonus, using fixed amounts chosen by company, branch and position codes.
    ''' The result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absences not covered by DIAST. The difference is clamped at 0 so it
                        ' never goes negative.
                        Dim mFaltas As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        mFaltas = IIf(mFaltas < 0, 0, mFaltas)

                        ' The rules run in sequence and later matches overwrite earlier ones. A
                        ' worker in company 001 gets 300 for positions starting 188, and 200 for
                        ' positions starting 187 or 32.
                        If .ClaveCompania.Trim = "001" And
                       Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And
                                  Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And
                            Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' Runs after the amount rules, so any absence cancels the company 001
                        ' bonus for those positions.
                        If .ClaveCompania.Trim = "001" And
                            (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") AndAlso mFaltas > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If
                        ' Company 005, branch 012, position 188 gets 100 regardless of absences.
                        ' If no rule matches, Total keeps its previous value.
                        If .ClaveCompania.Trim = "005" And
                         .ClaveSucursal.Trim = "012" And
                        Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If
                    ' The amount is added to PGR1 whether it came from capture, a rule, or an
                    ' earlier value.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message())
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus, computed exactly like p_40_PremioPuntualidad but with the PremioAsistencia
    ''' rates. One difference: for non-C categories, the 15-day amount Sc is checked before the
    ''' proportional rate Sp. Nothing is added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim II As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mPremioAsistencia As Double = mUMA * mDiasNomina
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
                            .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = ((mUMA * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        End If
                    End If
                    ' Only computed amounts are capped at the base times DNOM. For example, base
                    ' 100 with DNOM 15 caps at 1500.
                    If .Total >= mPremioAsistencia Then .Total = mPremioAsistencia
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message())
        End Try
    End Function

End Class
