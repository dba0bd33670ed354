' Computes a series of payroll earning concepts for one worker and period, each method reading the
' captured inputs of its item (Capturado, Cap1 to Cap3) in the shared concept collection and
' writing Total, Exento and Gravado back to that same item. Many methods also add to the running
' accumulators PGR1 or PGR2 in the same collection with +=, so each should run once per
' calculation or its amount is counted twice. Exempt caps are a number of days times
' gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, chosen per concept. The aguinaldo methods
' also reduce the cap by the year's exempt accumulation in mANUALES. The functions declare no
' return type and return nothing useful, so results flow only through the mutated items. Any
' exception is shown in a message box, leaving the items partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is not zeroed first, so when the concept is not captured, the value the item already
    ''' holds is what gets added to PGR1 and reported as fully taxable.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The whole amount goes into PGR1, so calling this twice for the same concepts
                ' adds it twice.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so an uncaptured concept adds nothing to PGR1 and ends fully
    ''' zero.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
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

    ''' <summary>
    ''' Same zero-then-Cap1 pattern as p_27D_AYUDA_TRANSPORTE_, with the whole amount taxable and
    ''' added to PGR1.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same zero-then-Cap1 pattern, fully taxable, added to PGR1.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept "29", which p_29_OTRAS_PERCEPCIONES_ also writes and adds to PGR1.
    ''' </summary>
    Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same zero-then-Cap1 pattern for concept "29B", fully taxable, added to PGR1.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Capturado is not checked; the first non-zero of Cap1, Cap2, Cap3 becomes Total (Cap1 = 0,
    ''' Cap2 = 500 gives 500). If all three are 0, Total keeps its prior value.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the aguinaldo amount, then splits it against a 30-day exempt cap reduced by the
    ''' year's already-exempt EX30 amount. The exempt part goes to EX30 and only the taxable part is
    ''' added to PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim gTopeExentoAguinaldo As Double

        Try

            ' Whether captured or not, Cap1 is read as a number of days times SueldoDiario. Only a
            ' captured item can instead give a direct amount in Cap2, or fall to 0.
            If mCONCEPTOS.Item("30").Capturado Then
                'Cap_01
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    ' For example, Cap1 = 15 days and SueldoDiario = 400 give 6000.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    'Cap_02
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                    'Cap_03
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The cap is 30 days of UMA when the concept's Exento_UMA flag is set, otherwise 30
            ' days of minimum wage.
            gTopeExentoAguinaldo = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Both values are compared as text, so the remaining cap becomes exactly 0 when they
            ' print the same. Otherwise the year's exempt amount is subtracted.
            If CStr(gTopeExentoAguinaldo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                gTopeExentoAguinaldo = 0
            Else
                gTopeExentoAguinaldo = gTopeExentoAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' When earlier payments already went past the cap, the remaining cap is clamped to 0
            ' rather than going negative.
            gTopeExentoAguinaldo = IIf(gTopeExentoAguinaldo <= 0, 0, gTopeExentoAguinaldo)

            ' With UMA_Diario = 100, the cap is 3000. An accumulated 1200 leaves 1800, so a Total
            ' of 2500 gives Exento 1800, Gravado 700 and PGR2 += 700.
            If mCONCEPTOS.Item("30").Total > gTopeExentoAguinaldo Then
                mCONCEPTOS.Item("EX30").Total = gTopeExentoAguinaldo
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = gTopeExentoAguinaldo
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' In this branch EX30 equals Total, so the amount added to PGR2 is 0.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A variant of the aguinaldo calculation in which the exempt split is the same, but the
    ''' uncaptured amount is prorated from the dias_aguinaldo table by seniority and days paid. PGR2
    ''' is never touched.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim vGrupoTS As DataRow()
        Dim gDiasProporcionales As Double
        Dim gTopeExentoAguinaldo As Double
        Dim gPaseCorto As Integer
        Dim gDiasMes As Integer
        Dim gAntiguedad As Integer


        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' Here the cap starts at the full 30 days. Amounts already exempt this year
                        ' are subtracted from it, and nothing is added to PGR2.
                        gTopeExentoAguinaldo = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                        ' A year's exempt accumulation above the 30-day cap leaves no exemption,
                        ' not a negative one.
                        If gTopeExentoAguinaldo < 0 Then gTopeExentoAguinaldo = 0

                        'Dias Mes
                        gDiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))


                        ' Here a captured Cap1 is an amount, not a number of days as in
                        ' p_30_AGUINALDO_.
                        If mCONCEPTOS.Item("30").Capturado Then
                            'Cap_01 (Concepto capturado como Percepcion)
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1

                            ' The test is strict, but when Total equals the cap both branches give
                            ' the same split.
                            If gTopeExentoAguinaldo > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total : mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = gTopeExentoAguinaldo : mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - gTopeExentoAguinaldo
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            'Si el paso corto es si, agrego 1 al dias pendientes
                            'Incorporacion del paso corto
                            'Se modifica para que solo tome en cuenta el dia de dscto por faltas en sus pendientes
                            gPaseCorto = 0
                            ' The extra day is added only when all five conditions hold. These are
                            ' a 31-day month, a Categoria starting with "Q", a period that closes
                            ' the month, a TipoTrabajador starting with "C" and PagoConfianza
                            ' switched on.
                            If gDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                gPaseCorto = 1
                            End If

                            ' Completed years of service are counted, and 1 is added. A hire
                            ' in December with a period ending the next January gives
                            ' 0 + 1 = 1, which is the row looked up as antiguedad.
                            gAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' The row is looked up by TipoTrabajador and seniority in
                            ' dbTIPOSINTEGRACION, with both values quoted as text in the filter.
                            vGrupoTS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & gAntiguedad & "'")
                            If vGrupoTS.Length > 0 Then
                                ' For example, 15 aguinaldo days give 15 / 365 ≈ 0.041096. When no
                                ' row matches, the factor stays 0 and Total ends as 0.
                                gDiasProporcionales = CInt(vGrupoTS(0)("dias_aguinaldo")) / 365
                            End If
                            ' Cap1 is overwritten with the daily factor, so after this call it
                            ' holds a fraction, not the captured amount.
                            mCONCEPTOS.Item("30").Cap1 = gDiasProporcionales

                            ' With a factor of 0.041096, DNOM = 15, DPEND = 0, pase corto 1 and
                            ' SueldoDiario = 300, the Total is 0.041096 × 16 × 300 ≈ 197.26.
                            mCONCEPTOS.Item("30").Total = gDiasProporcionales * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + gPaseCorto) * mTRABAJADOR.SueldoDiario
                            'No capturado
                            If gTopeExentoAguinaldo > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total : mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = gTopeExentoAguinaldo : mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - gTopeExentoAguinaldo
                            End If
                            ' EX30 carries the same exempt portion that was set on concept "30".
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the profit-sharing payment against a flat 15-day exempt cap. The exempt part goes to
    ''' EX31 and only the excess is added to PGR2.
    ''' </summary>
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gTopeExentoPTU As Double

        Try

            With mCONCEPTOS
                'AL calculo de anual se le carga el totl del periodo.
                If .Item("31").Capturado Then
                    'Cap_01
                    'Capturado Como Percepcion
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1

                        'Cap_02
                        'Capturado Como Percepcion (AGREGADO EL 08/Oct/2014)
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2

                        'Cap_03 
                        'Capturado Como Deduccion
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' Unlike aguinaldo, this cap is not reduced by any annual accumulation, so each
                ' call gets the full 15 days.
                gTopeExentoPTU = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' With UMA_Diario = 100, the cap is 1500. A Total of 4000 gives Exento 1500,
                ' Gravado 2500 and PGR2 += 2500, while 1200 stays fully exempt and adds 0.
                If .Item("31").Total > gTopeExentoPTU Then
                    .Item("EX31").Total = gTopeExentoPTU
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = gTopeExentoPTU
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
    ''' As in p_27B_AYUDA_GASOLINA_, Total is not zeroed, so an uncaptured item keeps its prior
    ''' value, which is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1 and Cap2, or 0 when captured with neither. Cap3 is ignored,
    ''' and an uncaptured item keeps its prior Total.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'AL calculo de anual se le carga el total del periodo.
                If mCONCEPTOS.Item("32B").Capturado Then
                    'Cap_01
                    'Capturado Como Percepcion
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                        'Cap_02
                        'Capturado Como Percepcion (AGREGADO EL 08/Oct/2014)
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2

                        'Cap_03 
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If
                ' This concept feeds PGR2 rather than PGR1, with no exemption at all.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the punctuality bonus from a captured value, or else from gPARAMS02 factors and
    ''' days worked (DVIG minus DAUS). Only the computed amount is limited to the chosen daily value
    ''' times DNOM days, and nothing is added to PGR1 or PGR2.
    ''' </summary>
    Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim gValorUMA As Double
            Dim gValorUMAAux As Double
            Dim gTopeCalculo As Double
            Dim gTotalD As Double

            ' The concept's AplicaUma must be exactly "SI" to use UMA; any other text selects the
            ' minimum wage.
            gValorUMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            gValorUMAAux = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            gTotalD = mCONCEPTOS.Item("DNOM").Total
            ' The limit is one daily value per paid day, for example 100 × 15 = 1500.
            gTopeCalculo = gValorUMA * gTotalD

            With mCONCEPTOS.Item("40")
                ' A captured value is taken from the first non-zero of Cap1 to Cap3 and is not
                ' limited by gTopeCalculo.
                If .Capturado Then
                    'Cap_01
                    'Capturado Como Percepcion
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                        'Cap_02
                        'Capturado Como Percepcion (AGREGADO EL 05/Dic/2011)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                        'Cap_03 
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Worker category "C" uses the Cp and Cc parameters, and every other category
                    ' uses Sp and Sc. In each pair the per-day factor wins over the fixed amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' With a value of 100, PremioPuntualidadCp = 0.1, DVIG = 15 and DAUS =
                            ' 2, the Total is 100 × 0.1 × 13 = 130.
                            .Total = gValorUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' A fixed amount per period that does not depend on days present.
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        '****************************
                        'PREMIO PUNTUALIDAD
                        '****************************
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = gValorUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' The period amount is prorated over 15 days, so 300 / 15 × (15 − 2) =
                            ' 260.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' When no parameter is above 0, Total keeps its prior value and is still
                    ' limited here.
                    If .Total >= gTopeCalculo Then .Total = gTopeCalculo
                End If

                ' The bonus is fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed punctuality amount for certain ClaveCompania, ClaveSucursal and ClavePuesto
    ''' prefixes, or uses Cap1 when captured. Both paths add the result to PGR1 as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim gDiasAusencia As Double


            With mCONCEPTOS
                With .Item("40B")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' DIAST days are subtracted from DAUS absences and the result is clamped
                        ' at 0, so DAUS = 2 and DIAST = 2 still count as no absence.
                        gDiasAusencia = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        gDiasAusencia = IIf(gDiasAusencia < 0, 0, gDiasAusencia)

                        ' The checks run in sequence, so a later match overwrites an earlier one.
                        ' A worker matching none of them keeps the Total the item already held.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' For company "001" and the three puesto prefixes, any remaining absence
                        ' cancels the amount set above.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") AndAlso gDiasAusencia > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If

                        ' This amount is given without any absence check.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100

                        End If

                    End If

                    ' PGR1 receives the Total whether it was captured or derived.
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the attendance bonus with the same structure, limit and AplicaUma rule as
    ''' p_40_PremioPuntualidad. It also adds nothing to PGR1 or PGR2.
    ''' </summary>
    Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim gValorUMA As Double
            Dim gValorUMAAux As Double
            Dim gTopeCalculo As Double
            Dim gTotalD As Double

            gValorUMA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            gValorUMAAux = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            gTotalD = mCONCEPTOS.Item("DNOM").Total
            gTopeCalculo = gValorUMA * gTotalD

            With mCONCEPTOS.Item("41")
                If .Capturado Then
                    'Cap_01
                    'Capturado Como Percepcion
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                        'Cap_02
                        'Capturado Como Percepcion (AGREGADO EL 05/Dic/2011)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                        'Cap_03 
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = gValorUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        '****************************
                        'PREMIO asistencia
                        '****************************
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = gValorUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' The limit is the chosen daily value times DNOM days and applies only to the
                    ' computed amount, not to a captured one.
                    If .Total >= gTopeCalculo Then .Total = gTopeCalculo
                End If

                ' The bonus is fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
