' Works out a run of income concepts for one worker and one period. Each method reads a concept
' from the shared concepts collection, sets its Total from the captured inputs (Capturado, Cap1 to
' Cap3) or from a formula, and then splits that Total into Exento and Gravado. Many methods also
' add their Total, or its taxable part, to the running accumulators PGR1 or PGR2 in the same
' collection, so each method must run only once per calculation. The year-end bonus and the
' profit-sharing payment limit their exempt part to a number of days of gPARAMS02.UMA_Diario or
' SalarioMinimoDf. Each method catches its own exceptions and shows them in a message box, which
' can leave the collection partly updated.
#Region "IMPORTS"

Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.SERVICIOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#End Region

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO
#Region "INGRESOS"
    ''' <summary>
    ''' Takes the captured amount as a fully taxable income and adds it to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is not reset first. When the concept is not captured, Total keeps the
                ' value it already had, and that value is still added to PGR1 and treated as
                ' taxable.
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The accumulator is added to, not assigned. Running this method twice in one
                ' calculation counts the amount twice in PGR1.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the 27B method, except that Total is cleared first. A concept that is not
    ''' captured therefore contributes 0 to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Clears Total, uses Cap1 only when captured, adds it to PGR1 and leaves nothing exempt.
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
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the clear-then-capture pattern. An uncaptured concept yields 0, is added to PGR1 and
    ''' is fully taxable.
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
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 29, which p_29_OTRAS_PERCEPCIONES_ also writes and adds to PGR1. Which of the
    ''' two the caller runs decides how 29 is filled.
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
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The same clear-then-capture pattern, applied to concept 29B.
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
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. With Cap1 = 0, Cap2 =
    ''' 250 and Cap3 = 80, Total becomes 250. If all three are 0, Total keeps its prior value.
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
    ''' Computes the year-end bonus and limits its exempt part to what remains of a 30-day annual
    ''' exemption after earlier exemptions recorded in mANUALES under EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '*********************************************
        '*            CALCULO DE AGUINALDO
        '*********************************************
        Try

            With mCONCEPTOS

                ' When captured, Cap1 counts days and is multiplied by the daily salary, while
                ' Cap2 is a direct amount. Cap1 = 10 with SueldoDiario = 400 gives 4000. Cap1 = 0
                ' with Cap2 = 3500 gives 3500.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still read as a number of days.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The annual exemption is 30 days of UMA when the concept is flagged Exento_UMA,
                ' and 30 days of the minimum wage otherwise.
                Dim mEx30 As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The two values are compared as strings, so the remaining exemption becomes
                ' exactly 0 whenever the accumulated amount prints the same as the cap. Otherwise
                ' the difference is taken, and it can be negative.
                If CStr(mEx30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEx30 = 0
                Else
                    mEx30 = mEx30 - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamps the remaining exemption at 0 so that an overdrawn annual exemption never
                ' gives a negative exempt amount.
                mEx30 = IIf(mEx30 <= 0, 0, mEx30)
                ' Example: a cap of 3000 with 1200 already accumulated leaves 1800. A Total of
                ' 2500 gives EX30 = 1800, adds 700 to PGR2 and sets Gravado to 700. A Total of
                ' 1000 is fully exempt and adds 0 to PGR2.
                If .Item("30").Total > mEx30 Then
                    .Item("EX30").Total = mEx30
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mEx30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Variant of the year-end bonus that prorates annual bonus days over the days paid in the
    ''' period. It uses the full 30-day exemption without subtracting earlier annual amounts, and it
    ''' does not touch PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                ' The exempt limit is 30 days of UMA or of minimum wage, chosen by Exento_UMA,
                ' just as in p_30_AGUINALDO_.
                Dim mEx30 As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                ' A captured Cap1 is taken as a direct amount here, not as days. The split is
                ' exempt up to mEx30, and the rest is taxable.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If mEx30 > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEx30
                        .Item("30").Gravado = .Item("30").Total - mEx30
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim bonoQ As Integer = 0
                    ' Adds one extra day to the day count only when all of these hold: the month
                    ' of the period start has 31 days, the period category begins with Q, the
                    ' period is flagged as month end, the worker type begins with C, and
                    ' PagoConfianza is on.
                    If mDiasMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim(), 1, 1) = "C" Then
                        If gPARAMS02.PagoConfianza Then bonoQ = 1
                    End If
                    ' Completed years at the period end, plus one. A December hire with a period
                    ' ending the next January gives 0 + 1 = 1.
                    Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the bonus days for the worker type and seniority. Single quotes in
                    ' the type are doubled so the filter string stays valid, and seniority is
                    ' matched as a quoted string.
                    Dim row() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & CStr(mAntiguedad) & "'")
                    Dim mAguinaldoDias As Double
                    ' When no row matches, mAguinaldoDias stays 0, so Total and both of its parts
                    ' become 0. Only the first matching row is used, and CInt rounds its day
                    ' count.
                    If row.Length > 0 Then
                        mAguinaldoDias = CInt(row(0).Item("dias_aguinaldo")) / 365
                    End If
                    ' After a non-captured run, Cap1 holds the daily fraction (days divided by
                    ' 365) in place of any captured value.
                    .Item("30").Cap1 = mAguinaldoDias
                    ' Example: 15 bonus days gives 15/365 ≈ 0.041096. With DNOM = 15, DPEND = 0
                    ' and bonoQ = 1, the day count is 16, and with SueldoDiario = 500 the Total is
                    ' ≈ 328.77.
                    .Item("30").Total = mAguinaldoDias * (.Item("DNOM").Total + .Item("DPEND").Total + bonoQ) * mTRAB.SueldoDiario
                    ' Example: with mEx30 = 3000, a Total of 328.77 is fully exempt. A Total of
                    ' 4000 splits into 3000 exempt and 1000 taxable. EX30 mirrors the exempt part.
                    If mEx30 > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEx30
                        .Item("30").Gravado = .Item("30").Total - mEx30
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment with an exemption of 15 days of UMA or minimum wage. Only the part
    ''' above that limit goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the first nonzero captured field. When the concept is not captured, Total
                ' keeps its prior value.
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

                Dim mEx30 As Double
                mEx30 = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: UMA_Diario = 100 gives a limit of 1500. A Total of 4000 gives EX31 =
                ' 1500 and adds 2500 to PGR2. A Total of 900 is fully exempt and adds 0.
                If .Item("31").Total > mEx30 Then
                    .Item("EX31").Total = mEx30
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEx30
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
    ''' <summary>
    ''' Like the 27B method, Total is reset to 0 only by a capture. Otherwise its prior value is
    ''' added to PGR1.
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 wins over Cap2. A captured concept with both at 0 gets Total 0, and an uncaptured one
    ''' keeps its prior Total.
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
                ' Unlike most methods here, the whole amount goes to PGR2 instead of PGR1 and
                ' nothing is exempt.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality award, either captured or computed from the worker category and gPARAMS02 rates.
    ''' It is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' mUMA and mSMG resolve to the same value. AplicaUma must equal "SI" exactly to
                ' select UMA.
                Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSMG As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDias As Double = mCONCEPTOS.Item("DNOM").Total
                ' The computed award is capped at one UMA (or minimum wage) per paid day. For
                ' example, 100 × 15 days gives 1500.
                Dim mTopeMaximo As Double = (mUMA * mDias)
                Dim c40 As CLS_CONCEPTO = mCONCEPTOS.Item("40")

                ' A captured value takes the first nonzero Cap field and bypasses the cap.
                If c40.Capturado Then
                    If c40.Cap1 <> 0 Then
                        c40.Total = c40.Cap1
                    ElseIf c40.Cap2 <> 0 Then
                        c40.Total = c40.Cap2
                    ElseIf c40.Cap3 <> 0 Then
                        c40.Total = c40.Cap3
                    Else
                        c40.Total = 0
                    End If
                Else
                    ' Workers in category C use the Cp rate times UMA per day worked, or else the
                    ' flat Cc amount. Other workers use the Sp rate, or else Sc spread over 15
                    ' days. If no rate is positive, Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            c40.Total = (mUMA * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            c40.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            c40.Total = (mUMA * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Example: Sc = 300, DVIG = 15 and DAUS = 2 give 20 × 13 = 260.
                            c40.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' The cap limits the award only from above. A negative result, when absences
                    ' exceed valid days, passes through unchanged.
                    If c40.Total >= mTopeMaximo Then
                        c40.Total = mTopeMaximo
                    End If
                End If

                c40.Exento = 0
                c40.Gravado = c40.Total - c40.Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed award by company and position prefix, dropped to 0 when absences exceed the DIAST
    ''' days. The result is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc
                mTrab = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' difAusInc counts absences beyond DIAST, floored at 0. DAUS = 3 with DIAST =
                    ' 2 gives 1.
                    Dim difAusInc As Double
                    difAusInc = .Item("DAUS").Total - .Item("DIAST").Total
                    difAusInc = IIf(difAusInc < 0, 0, difAusInc)
                    ' The checks run in sequence, and each match overwrites Total. Workers
                    ' matching none of them keep their prior Total.
                    If mTrab.ClaveCompania.Trim = "001" And Mid(mTrab.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTrab.ClaveCompania.Trim = "001" And Mid(mTrab.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If mTrab.ClaveCompania.Trim = "001" And Mid(mTrab.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If
                    ' For company 001, any of the three position groups loses the award when
                    ' difAusInc is positive. DAUS = 2 with DIAST = 2 keeps it.
                    If mTrab.ClaveCompania.Trim = "001" And (Mid(mTrab.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTrab.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTrab.ClavePuesto.Trim, 1, 3) = "187") AndAlso difAusInc > 0 Then
                        .Item("40B").Total = 0
                    End If
                    ' Company 005, branch 012 and position prefix 188 get 100 whatever their
                    ' absences, since the absence check above covers only company 001.
                    If mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim = "012" And Mid(mTrab.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If
                ' The accumulation runs for both captured and computed values.
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance award computed like the punctuality award but with its own rates. It is also
    ''' fully taxable and not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' As in the punctuality award, both variables hold the same UMA-or-minimum-wage value,
            ' selected when AplicaUma equals "SI".
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSMG As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDias As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mTopeMaximo As Double = (mUMA * mDias)
            Dim c41 As CLS_CONCEPTO = mCONCEPTOS.Item("41")

            With mCONCEPTOS
                If c41.Capturado Then
                    If c41.Cap1 <> 0 Then
                        c41.Total = c41.Cap1
                    ElseIf c41.Cap2 <> 0 Then
                        c41.Total = c41.Cap2
                    ElseIf c41.Cap3 <> 0 Then
                        c41.Total = c41.Cap3
                    Else
                        c41.Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            c41.Total = (mUMA * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            c41.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For non-C workers the order is reversed from the punctuality award: Sc
                        ' is tried before Sp.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            c41.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            c41.Total = (mUMA * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' The cap of one UMA or minimum wage per paid day applies only to the computed
                    ' branch, and only from above.
                    If c41.Total >= mTopeMaximo Then
                        c41.Total = mTopeMaximo
                    End If
                End If

                c41.Exento = 0
                c41.Gravado = c41.Total - c41.Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region


End Class
