' Works out a set of payroll earnings concepts. Each method reads the captured inputs (Capturado,
' Cap1–Cap3) of one concept, keyed by code in the concept collection, and writes its Total, Exento
' and Gravado back into that same collection. Most methods also add an amount into the accumulator
' concepts PGR1 or PGR2 with +=, so each should run once per calculation, after those accumulators
' are set up. Aguinaldo and PTU split their total into exempt and taxed parts against a cap of UMA
' or minimum-wage days taken from gPARAMS02, and aguinaldo also subtracts what the year has
' already exempted. Exceptions are caught and shown in a message box, so a failing step leaves the
' earlier assignments in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

#Region "Beneficios"

    ''' <summary>
    ''' Total is not reset first, so when the concept is not captured it keeps whatever it already
    ''' held, and that amount is still added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' Because this uses +=, a second call in the same calculation adds the same amount
                ' to PGR1 again.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                ' With Exento forced to 0, Gravado always equals Total, so the whole amount is
                ' treated as taxable.
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Resetting Total first means an uncaptured concept adds 0 to PGR1 instead of a
                ' leftover value.
                .Item("27D").Total = 0

                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Same reset-then-capture pattern as 27D, so an uncaptured 27E contributes nothing
                ' to PGR1.
                .Item("27E").Total = 0

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Same reset-then-capture pattern, fully taxable and added to PGR1.
                .Item("28").Total = 0

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' This method does not add concept 29 into PGR1, unlike its neighbours, and
                ' p_29_OTRAS_PERCEPCIONES_ writes the same concept 29.
                .Item("29").Total = 0

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado, so
                ' Cap1=0, Cap2=500, Cap3=200 gives 500. If all three are zero, Total keeps its
                ' previous value.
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When captured, a nonzero Cap1 is read as a number of days and multiplied by the
            ' daily salary, and a nonzero Cap2 is read as a ready amount. When not captured, Cap1
            ' is always read as days.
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

            Dim AguinaldoU As Double

            ' The exemption cap is 30 days of either UMA_Diario or SalarioMinimoDf, chosen by the
            ' concept's Exento_UMA flag.
            AguinaldoU = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The cap and the year's EX30 accumulation are compared as text. If they match,
            ' nothing is left to exempt. Otherwise the accumulation is subtracted, and the next
            ' step floors any negative remainder at zero.
            If CStr(AguinaldoU) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                AguinaldoU = 0
            Else
                AguinaldoU = AguinaldoU - mANUALES.Item("EX30").AcumuladoAnual
            End If

            AguinaldoU = IIf(AguinaldoU <= 0, 0, AguinaldoU)

            ' If the remaining cap is 2000 and Total is 5000, then EX30 and Exento become 2000,
            ' and Gravado and the PGR2 increase become 3000.
            If mCONCEPTOS.Item("30").Total > AguinaldoU Then
                mCONCEPTOS.Item("EX30").Total = AguinaldoU
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = AguinaldoU
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Total fits within the cap, so all of it is exempt and PGR2 grows by 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                '<RESPETA EXCENTO UMA
                Dim AguinaldoU As Double
                ' This cap is the full 30 days. Like p_30_AGUINALDO_, it subtracts the
                ' year's EX30 accumulation and is floored at zero.
                AguinaldoU = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' Unlike p_30_AGUINALDO_, there is no text comparison before subtracting. The
                ' floor on the next line still keeps the cap at or above zero.
                AguinaldoU = AguinaldoU - mANUALES.Item("EX30").AcumuladoAnual
                AguinaldoU = IIf(AguinaldoU <= 0, 0, AguinaldoU)

                ' mf0 is the number of days in the period's starting month. It is used only to
                ' detect a 31-day month for the extra day below.
                Dim mf0 As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then

                    ' Here Cap1 is taken as an amount, not as days, which differs from
                    ' p_30_AGUINALDO_. This method never adds the taxed part to PGR2.
                    .Item("30").Total = .Item("30").Cap1

                    ' Exento is the smaller of the remaining cap and Total. When the two are
                    ' equal, the else branch gives the same result with Gravado 0.
                    If AguinaldoU > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = AguinaldoU
                        .Item("30").Gravado = .Item("30").Total - AguinaldoU
                    End If

                    ' EX30 records this period's exempt part, so it matches Exento on concept 30.
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    ' One extra day is added only when all of these hold: the month has 31 days,
                    ' the period category starts with "Q", the period is marked as month end, the
                    ' worker type starts with "C", and PagoConfianza is set.
                    Dim ComplPrimaEnero As Integer = 0
                    If mf0 = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        If gPARAMS02.PagoConfianza = True Then ComplPrimaEnero = 1
                    End If

                    ' Completed years plus one. Someone hired in December has a value of 1 in a
                    ' period ending the next January.
                    Dim inAño As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, _
                                                        mPERIODO.FechaFinal) + 1


                    ' Looks up the worker type and the seniority year, written as a quoted string,
                    ' in the integration table, and uses the dias_aguinaldo of the first matching
                    ' row. With no match, mAguiAnt stays 0, and Total and the exemption become 0.
                    Dim drTI_AGUI() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & inAño & "'")
                    Dim mAguiAnt As Double
                    If drTI_AGUI.Length > 0 Then
                        ' Converting to Integer before dividing by 365 gives a per-day fraction,
                        ' for example 15 days becomes about 0.0411.
                        mAguiAnt = CType(drTI_AGUI(0)("dias_aguinaldo"), Integer) / 365
                    End If

                    ' Cap1 is overwritten with that daily fraction, so anything reading Cap1
                    ' afterwards sees the factor, not the captured days.
                    .Item("30").Cap1 = mAguiAnt
                    ' For 15 aguinaldo days, DNOM 15, DPEND 0, the extra day 1 and a daily salary
                    ' of 400, Total = 15/365 × 16 × 400 ≈ 263.01.
                    .Item("30").Total = mAguiAnt * (.Item("DNOM").Total + .Item("DPEND").Total + ComplPrimaEnero) * mTRABAJADOR.SueldoDiario

                    If AguinaldoU > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = AguinaldoU
                        .Item("30").Gravado = .Item("30").Total - AguinaldoU
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' When captured, Total is the first nonzero of Cap1 to Cap3, or 0. When not
                ' captured, Total keeps its prior value.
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

                Dim mPTU As Double

                ' The PTU cap is 15 days of UMA or minimum wage. Unlike aguinaldo, no annual
                ' accumulation is subtracted.
                mPTU = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' If 15 days of the chosen rate come to 1500 and Total is 4000, then EX31 and
                ' Exento are 1500, and Gravado and the PGR2 increase are 2500.
                If .Item("31").Total > mPTU Then
                    .Item("EX31").Total = mPTU
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Like 27B, Total is not reset when the concept is not captured, and the kept
                ' value still flows into PGR1.
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Separacion y finiquito"
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Cap1 is preferred and Cap2 is used only when Cap1 is zero. With neither set,
                ' Total becomes 0. When not captured, Total keeps its previous value.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If

                ' This amount goes into PGR2 rather than PGR1, and it is fully taxable.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function


#End Region

#Region "Otros"

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mUMA As Double
                mUMA = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSMDF As Double
                ' The rate is UMA_Diario only when AplicaUma is exactly "SI". Any other value
                ' falls back to SalarioMinimoDf.
                mSMDF = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                ' The computed premium is capped at the rate times the DNOM days. Captured amounts
                ' skip this cap.
                Dim mLimitePp As Double = mSMDF * mDNOM

                With .Item("40")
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

                        ' The days factor in each formula is DVIG − DAUS + DPEND. For category
                        ' "C", a positive PremioPuntualidadCp scales the rate per day, and
                        ' otherwise PremioPuntualidadCc is paid as a flat amount. If neither
                        ' parameter is positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then

                                .Total = mSMDF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)

                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' For other categories, PremioPuntualidadSp scales the rate per day.
                            ' Otherwise PremioPuntualidadSc is spread over 15 days, so Sc 300 with
                            ' DVIG 15, DAUS 2 and DPEND 0 gives 300/15 × 13 = 260.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mSMDF * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf (gPARAMS02.PremioPuntualidadSc > 0) Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If

                        End If

                        ' If the rate is 100 and DNOM is 15, any computed Total of 1500 or more
                        ' becomes 1500.
                        If .Total >= mLimitePp Then
                            .Total = mLimitePp
                        End If

                    End If

                    ' Fully taxable, and unlike 40B this premium is not added to PGR1.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mDIAST As Double
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    ' mDIAST is absences beyond DIAST, floored at zero. Any positive value cancels
                    ' the company "001" amounts below.
                    mDIAST = .Item("DAUS").Total - .Item("DIAST").Total
                    mDIAST = IIf(mDIAST < 0, 0, mDIAST)


                    ' Position prefixes are matched one after another, so a later match overrides
                    ' an earlier one. If no rule applies, Total keeps its previous value.
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' Condicionar Inasistencias
                    If t.ClaveCompania.Trim = "001" And (Mid(t.ClavePuesto.Trim, 1, 3) = "188" Or Mid(t.ClavePuesto.Trim, 1, 2) = "32" Or Mid(t.ClavePuesto.Trim, 1, 3) = "187") Then
                        ' Any absence counted in mDIAST drops these company "001" premiums to 0.
                        ' The company "005" rule below is checked afterwards and is not affected.
                        If mDIAST > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If


                    If t.ClaveCompania.Trim = "005" And t.ClaveSucursal.Trim = "012" And Mid(t.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If

                End If

                ' Whatever Total ends up as, whether captured, computed or left from before, is
                ' added to PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
