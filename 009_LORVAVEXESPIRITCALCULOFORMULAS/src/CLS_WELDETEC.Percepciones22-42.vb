' These routines compute payroll concepts 22 to 42 for one worker and period. Each reads captured
' amounts (Cap1, Cap2, Cap3, Capturado) from the shared concept collection and writes Total,
' Exento and Gravado back into it. Many also add their amount to running accumulators such as
' PGR1, PGR2, PERC or PSGR, so calling a routine twice in one calculation counts the amount twice.
' Premiums 40, 41 and 42 read totals of other concepts (01, 02P, 05, 14, DVIG, DVAC, DPXP, DIASO,
' DINCAP), so those concepts must already be filled when these run. Any exception is shown in a
' message box and not rethrown, which can leave a concept partly updated.
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

    ''' <summary>
    ''' The first non-zero capture is used, tried in the order Cap1, Cap2, Cap3. For example, with
    ''' Cap1=0, Cap2=500 and Cap3=200, Total becomes 500. If all three are zero, Total is not reset
    ''' and keeps whatever value it held before.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' This adds to the PGR1 accumulator instead of assigning it, so PGR1 collects
                ' every concept that follows this pattern in the current run.
                .Item("PGR1").Total += .Item("22").Total

                ' No exemption applies to this concept, so the whole Total becomes Gravado.
                .Item("22").Exento = 0

                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same first-non-zero capture rule as concept 22. The amount is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
                End If
                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

#Region "SP-AGO/2021"
    ''' <summary>
    ''' This uses the same first-non-zero capture and adds the result to PGR1. Exento is forced to
    ''' zero, so Gravado equals Total.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The logic matches concept 24 but is keyed on "24A". A captured amount of 300 in Cap2 with
    ''' Cap1 at zero gives Total 300 and adds 300 to PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' This follows the same Cap1/Cap2/Cap3 precedence as the other flat concepts. If none of the
    ''' captures is set, the prior Total still flows into PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only Cap1 is read, and only when the concept is flagged as captured. Cap2 and Cap3 are
    ''' ignored. Unlike its neighbours, this routine does not add the amount to PGR1.
    ''' </summary>
    Public Function p_28_Remuneracion_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_Remuneracion_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same first-non-zero capture rule, adds the amount to PGR1, and leaves the
    ''' amount fully taxable.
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is captured, Cap1 is read as a number of days, Cap2 as a direct amount, and
    ''' zero otherwise. When it is not captured, Cap1 is still read as days. For example, Cap1=15
    ''' with SueldoDiario=400 gives a Total of 6000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' The annual exempt ceiling is 30 days of either the UMA or the minimum wage,
                ' chosen by the concept's Exento_UMA flag. For example, UMA_Diario=100 gives 3000.
                Dim mLimiteExento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' If the amount already exempted this year equals the ceiling (compared as text
                ' after CStr), nothing remains exempt. Otherwise the yearly accumulation is
                ' subtracted. For example, 3000 minus 1000 already used leaves 2000.
                If CStr(mLimiteExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mLimiteExento = 0
                Else
                    mLimiteExento -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' This clamps the remaining exemption at zero, so an accumulation above the
                ' ceiling never produces a negative limit.
                mLimiteExento = IIf(mLimiteExento <= 0, 0, mLimiteExento)

                ' This continues the example with Total=6000 and a remaining limit of 2000. EX30
                ' and Exento become 2000, Gravado becomes 4000, and PGR2 grows by 4000.
                If .Item("30").Total > mLimiteExento Then
                    .Item("EX30").Total = mLimiteExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mLimiteExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the whole amount fits under the remaining limit, it is all exempt. PGR2
                    ' is then increased by zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The capture selection works like the flat concepts. The exemption, however, is 15 days of
    ''' UMA or minimum wage and is not reduced by any yearly accumulation, so each call gets the
    ''' full limit.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                Dim mLimiteExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' For example, with UMA_Diario=100 the limit is 1500. A Total of 2000 gives Exento
                ' 1500, Gravado 500, and adds 500 to PGR2.
                If .Item("31").Total > mLimiteExento Then
                    .Item("EX31").Total = mLimiteExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mLimiteExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This uses the flat first-non-zero capture rule. The amount goes to PGR1 with no exemption.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same pattern as concept 31A for "31B": the captured amount is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only Cap1 is read, and only when the concept is captured. The Total is still added to PGR1
    ''' when it is not captured, using whatever value Total already holds.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This routine only copies Cap1 into Total when the concept is captured. It sets no Exento or
    ''' Gravado and touches no accumulator.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value always wins. Otherwise any absence returned for the cut-off dates zeroes
    ''' the premium. Without absences, the amount depends on worker type "SA"/"SB" versus all
    ''' others, each with a fixed-amount parameter tried first and a percentage parameter second.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mFaltas = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                ' The absence discount is the daily wage times the DIASO total. For example, 400 ×
                ' 2 = 800, which is subtracted from the percentage base below.
                Dim mDescuentoFaltas = mTRABAJADOR.SueldoDiario * .Item("DIASO").Total
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                Else
                    If mFaltas > 0 Then
                        .Item("40").Total = 0
                    Else
                        Dim mValor As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                ' The fixed premium is prorated by the paid days. For example,
                                ' with a premium of 300, period Dias of 15, and DVIG+DVAC+DPXP
                                ' equal to 12, the result is 300 / 15 × 12 = 240.
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                ' The percentage variant applies to the sum of concepts 01, 02P
                                ' and 05 minus the absence discount. For example, (3000 + 0 + 500
                                ' − 800) × 0.1 = 270.
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - mDescuentoFaltas) * gPARAMS02.PremioPuntualidadSp
                            Else
                                .Item("40").Total = 0
                            End If
                        Else
                            ' In this non-SA/SB branch no zero is assigned when both parameters
                            ' are zero, so Total keeps its prior value.
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - mDescuentoFaltas) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                    End If
                End If

                ' The premium is fully taxable. It is not added to PGR1 or any other accumulator
                ' here.
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Incapacity days from DINCAP are added to the absence count, so either absences
                ' or incapacity block the computed premium.
                Dim mFaltas = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                mFaltas += .Item("DINCAP").Total
                Dim mDescuentoFaltas = mTRABAJADOR.SueldoDiario * .Item("DIASO").Total
                Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' A captured flag with Cap1 of zero still takes this branch and yields zero, so
                ' Cap2 and Cap3 are not tried. Only these captured branches add to PGR1 and PERC.
                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap2 <> 0 Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap3 <> 0 Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf mFaltas >= 1 Then
                    .Item("41").Total = 0
                Else
                    Dim mValor As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The computed premium is not added to PGR1 or PERC, unlike the captured
                    ' branches above.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If gPARAMS02.PremioAsistenciaSc <> 0 Then
                            .Item("41").Total = gPARAMS02.PremioAsistenciaSc / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - mDescuentoFaltas) * gPARAMS02.PremioAsistenciaSp
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaCc <> 0 Then
                            ' For workers outside "SA"/"SB", the fixed amount is used as is,
                            ' without the day proration applied to SA/SB workers. For example, a
                            ' parameter of 250 gives 250 regardless of days.
                            .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                        ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                            ' For example, with 01=3000, 02P=0, 05=500, a discount of 400 and a
                            ' percentage of 0.1, the premium is (3500 − 400) × 0.1 = 310.
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total - mDescuentoFaltas) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim mTr = mTRABAJADOR
                Dim mC = mCONCEPTOS
                Dim mA = mANUALES

                Dim mValor As Double
                ' The fund ceiling base and the exempt ceiling base are chosen independently, by
                ' AplicaUma and by Exento_UMA respectively.
                mValor = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mLimiteExento As Double
                mLimiteExento = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The monthly ceiling is 30 × 10 × 13% of the base, then halved. For example, a
                ' base of 100 gives 3900 / 2 = 1950.
                Dim mTopeFondoMes = mValor * 30 * 10 * 0.13
                mTopeFondoMes = mTopeFondoMes / 2
                ' The exempt ceiling is not halved. It is reduced by what EX42 has already
                ' accumulated this month and clamped at zero. For example, 3900 − 3000 = 900.
                Dim mTopeExentoMes = mLimiteExento * 30 * 10 * 0.13
                mTopeExentoMes -= mA.Item("EX42").AcumuladoMensual
                mTopeExentoMes = IIf(mTopeExentoMes <= 0, 0, mTopeExentoMes)
                Dim mDiasPeriodo As Double = .Dias
                Dim mDiasBase As Double = mC.Item("DVIG").Total + mC.Item("DVAC").Total + mC.Item("DPXP").Total

                Dim mFondoTrabajador As Double
                ' A captured fund skips the computation entirely. Its exemption is the smaller of
                ' Cap1 and the remaining exempt ceiling.
                If mC.Item("42").Capturado Then
                    mC.Item("42").Total = mC.Item("42").Cap1
                    mFondoTrabajador = mC.Item("42").Total
                    If mFondoTrabajador > mTopeExentoMes Then mC.Item("42").Exento = mTopeExentoMes Else mC.Item("42").Exento = mFondoTrabajador
                Else
                    Dim mPorcentaje As Double
                    If mTr.TipoTrabajador.Trim = "SA" Or mTr.TipoTrabajador.Trim = "SB" Then
                        mPorcentaje = gPARAMS02.FondoAhorroSp
                    Else

                        mPorcentaje = gPARAMS02.FondoAhorroCp
                    End If
                    ' The worker share is daily wage × paid days (DVIG+DVAC+DPXP) × the percentage
                    ' for the worker type. For example, 400 × 15 × 0.13 = 780.
                    mFondoTrabajador = mTr.SueldoDiario * mDiasBase * mPorcentaje
                    Dim mFondoPatron As Double
                    ' The employer share is the percentage of concept 05, capped at the fund
                    ' ceiling. It stays zero when concept 05 is negative.
                    If mC.Item("05").Total >= 0 Then
                        mFondoPatron = mC.Item("05").Total * mPorcentaje
                        If mFondoPatron > mTopeFondoMes Then mFondoPatron = mTopeFondoMes
                        If mFondoPatron > mTopeExentoMes Then
                            mC.Item("42").Exento += mTopeExentoMes
                        Else
                            mC.Item("42").Exento += mFondoPatron
                        End If
                    End If

                    Dim mProrrateo As Double
                    ' The proration share comes from concept 14. It remains zero when concept 14
                    ' is zero.
                    If mC.Item("14").Total <> 0 Then
                        mProrrateo = mC.Item("14").Total * mPorcentaje
                    End If
                    mFondoTrabajador += mFondoPatron
                    mFondoTrabajador += mProrrateo

                    ' The combined shares are capped at the fund ceiling. Exento is then set to
                    ' the smaller of that sum and the exempt ceiling. For example, 780 + 65 = 845,
                    ' which fits under 900, so 845 is exempt.
                    If mFondoTrabajador > mTopeFondoMes Then mFondoTrabajador = mTopeFondoMes
                    If mFondoTrabajador > mTopeExentoMes Then mC.Item("42").Exento = mTopeExentoMes Else mC.Item("42").Exento = mFondoTrabajador
                End If

                ' The same fund amount is written to 42, 54A and 54. EX42 mirrors the exemption,
                ' and only the taxable remainder is added to PSGR.
                mC.Item("42").Total = mFondoTrabajador
                mC.Item("54A").Total = mFondoTrabajador
                mC.Item("54").Total = mFondoTrabajador
                mC.Item("EX42").Total = mC.Item("42").Exento
                mC.Item("PSGR").Total += mC.Item("42").Total - mC.Item("EX42").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

End Class
