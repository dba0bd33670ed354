' Computes earnings concepts (gas, transport, school supplies, death aid, bonuses, year-end bonus,
' profit sharing, special and retirement gratuities, punctuality and attendance awards) for one
' worker and period. Each method reads its concept from the shared mCONCEPTOS collection by code,
' sets Total, then splits it into Exento and Gravado, where Gravado is Total minus Exento. Several
' methods add their taxable amount into the shared PGR1 or PGR2 accumulators, so calling one twice
' in the same calculation adds its amount twice. The year-end bonus and profit-sharing methods cap
' the exempt part at 30 or 15 days of the daily UMA or minimum wage, chosen by the concept's
' Exento_UMA flag, and the year-end bonus also subtracts the year's accumulated EX30 from
' mANUALES. Each method catches its own exceptions and shows them in a message box, so any fields
' written before the failure keep their new values.
#Region "IMPORTACION DE ESPACIOS DE NOMBRES"
Imports System.Math
Imports System.Windows.Forms
#End Region

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "GASTOS"


    ''' <summary>
    ''' Fixed-amount pattern shared by 27B, 27D, 27E, 28, 29 and 29B: Total is cleared, replaced by
    ''' Cap1 only when captured, added to PGR1, and left fully taxable. Example: captured Cap1 = 500
    ''' gives Total 500, PGR1 +500, Exento 0, Gravado 500.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27B").Total = 0R
                If .Item("27B").Capturado Then
                    ' Total is reset first. When not captured it stays 0 and adds nothing
                    ' to PGR1.
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same reset, capture and PGR1 steps as 27B, applied to concept 27D.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0R
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same reset, capture and PGR1 steps as 27B, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0R
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same reset, capture and PGR1 steps as 27B, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0R
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "BONO POR PRODUCTIVIDAD"


    ''' <summary>
    ''' Writes concept 29 and adds it to PGR1; p_29_OTRAS_PERCEPCIONES_ also adds concept 29 to
    ''' PGR1, so running both in one calculation counts it twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0R
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " + ex.Message)
        End Try

    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0R
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Ignores Capturado and does not clear Total first: it takes the first nonzero of Cap1, Cap2,
    ''' Cap3. Example: Cap1 0, Cap2 250 gives Total 250. If all three are zero, whatever Total
    ''' already held is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try

    End Function


#End Region

#Region "PAGO DE AGUINALDO"


    ''' <summary>
    ''' Year-end bonus. When captured, a nonzero Cap1 counts as days and is multiplied by
    ''' SueldoDiario, while Cap2 is taken as a ready amount. When not captured, Cap1 is used as
    ''' days. Example: Cap1 15, SueldoDiario 200 gives Total 3000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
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

            Dim LIM_EXENTO As Double
            ' Annual exempt ceiling is 30 days of the daily UMA or the daily minimum wage, chosen
            ' by the concept's Exento_UMA flag.
            LIM_EXENTO = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Equality is tested on the string forms, so an accumulated amount that prints the
            ' same as the ceiling leaves exactly 0 remaining, even if the doubles differ below the
            ' printed precision.
            If CStr(LIM_EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                LIM_EXENTO = 0
            Else
                LIM_EXENTO = LIM_EXENTO - mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' An accumulated exempt amount above the ceiling would leave a negative remainder; it
            ' is clamped to 0, making the whole bonus taxable.
            LIM_EXENTO = IIf(LIM_EXENTO <= 0, 0, LIM_EXENTO)

            ' Example: 3000 remaining, Total 4000 gives EX30 3000, PGR2 +1000, Exento 3000,
            ' Gravado 1000. In the else branch the whole Total is exempt and PGR2 grows by 0.
            If mCONCEPTOS.Item("30").Total > LIM_EXENTO Then
                mCONCEPTOS.Item("EX30").Total = LIM_EXENTO
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = LIM_EXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of the year-end bonus in which a captured Cap1 is an amount, not days. An uncaptured
    ''' bonus is computed from the seniority table and days paid. Both paths write the exempt part
    ''' to EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T = mTRABAJADOR
                Dim P = mPERIODO
                ' This version caps each payment at 30 days' worth less the yearly EX30 total.
                ' It does not add to PGR2.
                Dim LIM_EXENTO As Double = Max(0R, CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual)
                ' Day count of the month holding the period start. It matters only for the one-day
                ' adjustment below.
                Dim dias_mes As Integer = Date.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
                Dim Bankcero As Integer
                Dim antiguedad As Integer
                Dim factortmp As Double
                Dim factores() As DataRow

                'VERIFICA SI EL CONCETO ESTA CAPTURADO
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' When the limit equals Total, the else branch also gives Exento = Total and
                    ' Gravado = 0, so the strict comparison changes nothing.
                    If LIM_EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = LIM_EXENTO
                        .Item("30").Gravado = .Item("30").Total - LIM_EXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Bankcero = 0 'ajuste por ausentismo
                    ' Adds one extra day only when all hold: a 31-day month, a period category
                    ' starting with "Q", a month-end period, a worker type starting with "C", and
                    ' the PagoConfianza parameter on.
                    If dias_mes = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        Bankcero = 1
                    End If
                    ' Completed years served up to the period end, plus one. Hiring late in one
                    ' year with a period ending early in the next gives 0 + 1 = 1.
                    antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Finds the integration row for the worker type and seniority year. Single
                    ' quotes in the type are doubled to fit DataTable.Select filter syntax.
                    factores = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + CStr(antiguedad) + "'")
                    ' With no matching row, factortmp stays 0, so Total, Exento and EX30 all end
                    ' at 0.
                    If factores.Length > 0 Then
                        ' Daily accrual factor. Example: 15 bonus days gives 15 / 365 ≈ 0.0411.
                        factortmp = CInt(factores(0)("dias_aguinaldo")) / 365
                    End If
                    ' Cap1 is overwritten with the computed factor, so after an uncaptured run it
                    ' holds the factor, not a user entry.
                    .Item("30").Cap1 = factortmp
                    ' Example: factor 15/365, DNOM 14, DPEND 1, Bankcero 1 makes 16 days; at
                    ' SueldoDiario 365 the Total is 15/365 × 16 × 365 = 240.
                    .Item("30").Total = factortmp * (.Item("DNOM").Total + .Item("DPEND").Total + Bankcero) * T.SueldoDiario
                    If LIM_EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = LIM_EXENTO
                        .Item("30").Gravado = .Item("30").Total - LIM_EXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "PAGO DE P.T.U."


    ''' <summary>
    ''' Profit-sharing payment. Total is set only when captured, from the first nonzero of Cap1,
    ''' Cap2, Cap3, or 0. Otherwise it keeps its current value and still goes through the exempt
    ''' split.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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

                Dim LIM_EXENTO As Double
                ' Exempt ceiling is 15 days of the daily UMA or minimum wage. Unlike the year-end
                ' bonus, no yearly accumulation is subtracted.
                LIM_EXENTO = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: daily value 100 gives a ceiling of 1500; Total 2000 gives EX31 1500,
                ' PGR2 +500, Gravado 500. Totals at or below 1500 are fully exempt.
                If .Item("31").Total > LIM_EXENTO Then
                    .Item("EX31").Total = LIM_EXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = LIM_EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is not cleared first, so when the concept is not captured its current value is added
    ''' to PGR1 again and treated as fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Retirement gratuity: Cap1, then Cap2, then 0 when captured. It adds to PGR2 rather than PGR1
    ''' and is fully taxable. Uncaptured, the current Total is kept.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try

    End Function

#End Region

#Region "PREMIOS"


    ''' <summary>
    ''' Punctuality award. Captured amounts are used as entered. Computed amounts depend on the
    ''' worker's CategoriaFactor and on parameter rates, and are capped. The result is fully taxable
    ''' and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim DiasTransporte As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim FACTOR As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasLaborados As Double = mCONCEPTOS.Item("DNOM").Total
            ' Cap on the computed award: the daily UMA or minimum wage (per AplicaUma = "SI")
            ' times the days in DNOM. Example: daily 100 and 14 days give 1400.
            Dim EXENTOTRANSPORTE As Double = DiasTransporte * DiasLaborados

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

                    ' For category "C", a positive Cp rate pays the daily value × rate × (DVIG −
                    ' DAUS) days, else a positive Cc pays a flat amount. If neither parameter is
                    ' positive, Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = DiasTransporte * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = DiasTransporte * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is spread over 15 days. Example: Sc 300, DVIG 15, DAUS 1 gives 20
                            ' × 14 = 280.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If


                    ' The cap is checked only on computed amounts; captured amounts are never
                    ' limited by it.
                    If .Total >= EXENTOTRANSPORTE Then
                        .Total = EXENTOTRANSPORTE
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality award A. When not captured, it pays fixed amounts chosen by company and position
    ''' prefix, and later checks override earlier ones. The amount is added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T = mTRABAJADOR
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences net of DIAST, clamped at 0. Example: DAUS 2, DIAST 3 gives 0, so
                    ' the award is kept.
                    Dim auss As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    auss = IIf(auss < 0, 0, auss)
                    .Item("40B").Total = 0R
                    If T.ClaveCompania.Trim = "001" And Mid(T.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If T.ClaveCompania.Trim = "001" And Mid(T.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If T.ClaveCompania.Trim = "001" And Mid(T.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' In company "001", any remaining absence day cancels the 300 or 200 set just
                    ' above for positions 188, 187 or 32.
                    If T.ClaveCompania.Trim = "001" And (Mid(T.ClavePuesto.Trim, 1, 3) = "188" Or Mid(T.ClavePuesto.Trim, 1, 2) = "32" Or Mid(T.ClavePuesto.Trim, 1, 3) = "187") AndAlso auss > 0 Then
                        .Item("40B").Total = 0
                    End If

                    ' Company "005", branch "012", position 188 gets 100 no matter how many
                    ' absences remain.
                    If T.ClaveCompania.Trim = "005" And T.ClaveSucursal.Trim = "012" And Mid(T.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Attendance award, following the same capture, cap and taxable rules as the punctuality
    ''' award. It is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim DiasTransporte As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim FACTOR As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasLaborados As Double = mCONCEPTOS.Item("DNOM").Total
            Dim EXENTOTRANSPORTE As Double = DiasTransporte * DiasLaborados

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
                            .Total = DiasTransporte * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' Unlike the punctuality award, workers outside category "C" check the
                        ' per-15-days Sc rate before the Sp rate, so a positive Sc wins even when
                        ' Sp is also set.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = DiasTransporte * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If

                    End If

                    ' Example: daily 100 and DNOM 14 cap a computed award at 1400; a captured
                    ' amount skips this check.
                    If .Total >= EXENTOTRANSPORTE Then
                        .Total = EXENTOTRANSPORTE
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try

    End Function


#End Region

#End Region


End Class
