' Computes a run of payroll income items for one worker and one period, each method reading the
' captured fields (Capturado, Cap1 to Cap3) of its own entry in the concept collection and writing
' back that entry's Total, Exento and Gravado. Several methods also add an amount to an
' accumulator entry, PGR1 for the ordinary items and PGR2 for aguinaldo, PTU and retirement items,
' so they must run once each and before anything reads those accumulators. The aguinaldo and PTU
' methods cap the exempt part at 30 or 15 days of either the daily UMA or the Df minimum wage,
' chosen by the entry's Exento_UMA flag, and aguinaldo also subtracts what the annual collection
' already shows as exempt. Every method catches any exception and only shows it in a message box
' with its own name, so a failure can leave entries partly updated and the caller is never told.
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is reset before the capture check so that an uncaptured entry adds 0 to
                ' PGR1 rather than whatever value it held from an earlier run.
                .item("27D").Total = 0

                If .item("27D").Capturado = True Then
                    .item("27D").Total = .item("27D").Cap1
                End If

                ' PGR1 is incremented, not assigned, so running this method twice in one
                ' calculation counts the amount twice.
                .item("PGR1").Total += .item("27D").Total

                ' The whole amount is taxable: a captured Cap1 of 500 gives Total 500, Exento 0
                ' and Gravado 500.
                .item("27D").Exento = 0
                .item("27D").Gravado = .item("27D").Total - .item("27D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same reset, capture, PGR1 and fully taxable pattern as the transport helper,
    ''' applied to the 27E entry.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .item("27E").Total = 0

                If .item("27E").Capturado = True Then
                    .item("27E").Total = .item("27E").Cap1
                End If

                .item("PGR1").Total += .item("27E").Total

                .item("27E").Exento = 0
                .item("27E").Gravado = .item("27E").Total - .item("27E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same pattern again for the 28 entry: a captured Cap1 goes to Total and PGR1, with
    ''' no exempt part.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .item("28").Total = 0

                If .item("28").Capturado = True Then
                    .item("28").Total = .item("28").Cap1
                End If

                .item("PGR1").Total += .item("28").Total

                .item("28").Exento = 0
                .item("28").Gravado = .item("28").Total - .item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern for the 29 entry, which p_29_OTRAS_PERCEPCIONES_ also writes and adds
    ''' to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .item("29").Total = 0

                If .item("29").Capturado = True Then
                    .item("29").Total = .item("29").Cap1
                End If

                .item("PGR1").Total += .item("29").Total

                .item("29").Exento = 0
                .item("29").Gravado = .item("29").Total - .item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same pattern for the 29B entry, taking only Cap1 when the entry is captured.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .item("29B").Total = 0

                If .item("29B").Capturado = True Then
                    .item("29B").Total = .item("29B").Cap1
                End If

                .item("PGR1").Total += .item("29B").Total

                .item("29B").Exento = 0
                .item("29B").Gravado = .item("29B").Total - .item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3, so Cap1 0, Cap2 250
    ''' and Cap3 90 give 250; when all three are zero Total is not reset and keeps its previous
    ''' value.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("29").Cap1 <> 0 Then
                    .item("29").Total = .item("29").Cap1
                ElseIf .item("29").Cap2 <> 0 Then
                    .item("29").Total = .item("29").Cap2
                ElseIf .item("29").Cap3 <> 0 Then
                    .item("29").Total = .item("29").Cap3
                End If

                .item("PGR1").Total += .item("29").Total

                .item("29").Exento = 0
                .item("29").Gravado = .item("29").Total - .item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a number of days multiplied by the daily salary: 15 days at 400 give 6000. When the
    ''' entry is captured, Cap2 is used as a direct amount if Cap1 is zero, and an uncaptured entry
    ''' always uses the Cap1 days.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("30").Capturado = True Then
                    If .item("30").Cap1 <> 0 Then
                        .item("30").Total = .item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .item("30").Cap2 <> 0 Then
                        .item("30").Total = .item("30").Cap2
                    Else
                        .item("30").Total = 0
                    End If
                Else
                    .item("30").Total = .item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The yearly exempt ceiling is 30 days of the chosen daily base, so a daily UMA of
                ' 100 gives 3000.
                Dim mLIMITE_EXENTO As Double = IIf(.item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Exact equality is tested on the string forms of both values; otherwise the
                ' amount already exempt this year is subtracted, so a ceiling of 3000 less 1000
                ' accumulated leaves 2000.
                If CStr(mLIMITE_EXENTO) = CStr(mANUALES.item("EX30").AcumuladoAnual) Then
                    mLIMITE_EXENTO = 0
                Else
                    mLIMITE_EXENTO = mLIMITE_EXENTO - mANUALES.item("EX30").AcumuladoAnual
                End If
                ' If earlier payments already used more than the ceiling, the remaining limit is
                ' clamped to 0 and the whole payment becomes taxable.
                mLIMITE_EXENTO = IIf(mLIMITE_EXENTO <= 0, 0, mLIMITE_EXENTO)

                ' With Total 6000 and a limit of 2000, EX30 and Exento get 2000, and Gravado and
                ' the PGR2 increment both get 4000; in the else branch everything is exempt and
                ' PGR2 grows by 0.
                If .item("30").Total > mLIMITE_EXENTO Then
                    .item("EX30").Total = mLIMITE_EXENTO
                    .item("PGR2").Total += (.item("30").Total - .item("EX30").Total)
                    .item("30").Exento = mLIMITE_EXENTO
                    .item("30").Gravado = .item("30").Total - .item("30").Exento
                Else
                    .item("EX30").Total = .item("30").Total
                    .item("PGR2").Total += (.item("30").Total - .item("EX30").Total)
                    .item("30").Exento = .item("30").Total
                    .item("30").Gravado = .item("30").Total - .item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 here is the amount itself, while an uncaptured entry
    ''' derives its amount from the days worked and a factor table.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim IT As CLS_TRABAJADORc = mTRABAJADOR
                Dim ITP As CLS_PERIODO = mPERIODO

                Dim FactorAguinaldo As Double
                ' As in p_30_AGUINALDO_, this limit is reduced by what was already exempt this
                ' year, but no taxable part is added to PGR2.
                Dim mEXENTO As Double = IIf(.item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.item("EX30").AcumuladoAnual
                If mEXENTO < 0 Then mEXENTO = 0
                Dim Anual As Integer
                Dim Bono As Integer
                ' This is the number of days in the month that contains the period's start date,
                ' used only for the bonus day test below.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(ITP.FechaInicial), Month(ITP.FechaInicial))

                If .item("30").Capturado Then
                    .item("30").Total = .item("30").Cap1
                    If (mEXENTO > .item("30").Total) Then
                        .item("30").Exento = .item("30").Total
                        .item("30").Gravado = 0
                    Else
                        .item("30").Exento = mEXENTO
                        .item("30").Gravado = .item("30").Total - mEXENTO
                    End If
                    .item("EX30").Total = .item("30").Exento
                Else
                    Bono = 0
                    ' One extra day is paid only when all five conditions hold: a 31-day month, a
                    ' category starting with Q, a period flagged as month end, a worker type
                    ' starting with C, and the PagoConfianza parameter set.
                    If DiasMes = 31 And Mid(ITP.Categoria, 1, 1) = "Q" And ITP.IsMesFin = True And Mid(IT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Bono = 1

                    ' Completed years of service plus one. A hire in the last month of one year, with
                    ' a period ending in the next month, gives 0 + 1 = 1.
                    Anual = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the row for the worker type and the service year; if no row
                    ' matches, FactorAguinaldo stays 0 and the computed Total is 0.
                    Dim DR() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Anual & "'")
                    ' The factor is the yearly aguinaldo days spread over 365, so 15 days gives
                    ' about 0.0411 per day worked.
                    If DR.Length > 0 Then FactorAguinaldo = CInt(DR(0)("dias_aguinaldo")) / 365
                    ' The factor is written back into Cap1, overwriting that field for anything
                    ' that reads the entry later.
                    .item("30").Cap1 = FactorAguinaldo

                    ' With a factor of 15/365, 15 DNOM days, 0 DPEND days, a bonus of 1 and a
                    ' daily salary of 365, this gives 15/365 × 16 × 365 = 240.
                    .item("30").Total = FactorAguinaldo * (.item("DNOM").Total + .item("DPEND").Total + Bono) * IT.SueldoDiario

                    ' When the remaining limit equals Total, the else branch gives the same
                    ' result: everything exempt and Gravado 0.
                    If (mEXENTO > .item("30").Total) Then
                        .item("30").Exento = .item("30").Total
                        .item("30").Gravado = 0
                    Else
                        .item("30").Exento = mEXENTO
                        .item("30").Gravado = .item("30").Total - mEXENTO
                    End If

                    ' EX30 records the exempt part so the annual accumulation can reduce the limit
                    ' on later aguinaldo payments.
                    .item("EX30").Total = .item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the entry is not captured, Total is left as it was and only the exempt split below is
    ''' recomputed.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("31").Capturado = True Then
                    If .item("31").Cap1 <> 0 Then
                        .item("31").Total = .item("31").Cap1
                    ElseIf .item("31").Cap2 <> 0 Then
                        .item("31").Total = .item("31").Cap2
                    ElseIf .item("31").Cap3 <> 0 Then
                        .item("31").Total = .item("31").Cap3
                    Else
                        .item("31").Total = 0
                    End If
                End If

                ' The exempt limit is 15 days of the chosen daily base and, unlike aguinaldo, is
                ' not reduced by anything paid earlier in the year.
                Dim mLIMITE_EXENTO As Double = IIf(.item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' With a daily base of 100 the limit is 1500, so a Total of 4000 puts 1500 in EX31
                ' and Exento and adds 2500 to PGR2 and Gravado.
                If .item("31").Total > mLIMITE_EXENTO Then
                    .item("EX31").Total = mLIMITE_EXENTO
                    .item("PGR2").Total += (.item("31").Total - .item("EX31").Total)
                    .item("31").Exento = mLIMITE_EXENTO
                    .item("31").Gravado = .item("31").Total - .item("31").Exento
                Else
                    .item("EX31").Total = .item("31").Total
                    .item("PGR2").Total += (.item("31").Total - .item("EX31").Total)
                    .item("31").Exento = .item("31").Total
                    .item("31").Gravado = .item("31").Total - .item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is not reset here, so an uncaptured entry keeps its previous Total and adds that value
    ''' to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("31A").Capturado = True Then
                    .item("31A").Total = .item("31A").Cap1
                End If

                .item("PGR1").Total += .item("31A").Total

                .item("31A").Exento = 0
                .item("31A").Gravado = .item("31A").Total - .item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry takes Cap1, then Cap2, then 0; the whole amount goes to PGR2 rather than
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.item("32B").Capturado = True Then
                    If mCONCEPTOS.item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.item("32B").Total = mCONCEPTOS.item("32B").Cap1
                    ElseIf mCONCEPTOS.item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.item("32B").Total = mCONCEPTOS.item("32B").Cap2
                    Else
                        mCONCEPTOS.item("32B").Total = 0
                    End If
                End If

                .item("PGR2").Total += .item("32B").Total

                mCONCEPTOS.item("32B").Exento = 0
                mCONCEPTOS.item("32B").Gravado = mCONCEPTOS.item("32B").Total - mCONCEPTOS.item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The chosen daily base, UMA when AplicaUma is "SI" and the Df minimum wage otherwise, times
    ''' DNOM is used as a ceiling on the premium's Total, not as an exempt amount; Exento always
    ''' ends at 0 and no accumulator is updated.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim UMA As Double = IIf(mCONCEPTOS.item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mPREMIOD As Double = IIf(mCONCEPTOS.item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DNOM As Double = mCONCEPTOS.item("DNOM").Total
            Dim EXENTO As Double = UMA * DNOM

            With mCONCEPTOS.item("40")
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
                    ' Category C workers use a per-day rate Cp times the base if one is set, or
                    ' else a flat Cc amount; other workers use the Sp per-day rate, or else Sc
                    ' spread over 15 days.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = UMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            ' For example, a base of 100, an Sp of 0.1, 15 DVIG days and 2 DAUS
                            ' days give 100 × 0.1 × 13 = 130.
                            .Total = UMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        End If
                    End If
                    ' Only computed amounts are capped: with a base of 100 and 15 DNOM days,
                    ' anything of 1500 or more becomes 1500, and captured amounts pass through
                    ' unchanged. If no parameter is above 0, Total keeps its previous value.
                    If .Total >= EXENTO Then
                        .Total = EXENTO
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is used as is; otherwise fixed amounts come from the company, branch and
    ''' position prefix, and each later If overrides an earlier one. If nothing matches, Total keeps
    ''' its previous value.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim IT As CLS_TRABAJADORc = mTRABAJADOR
                If .item("40B").Capturado Then
                    .item("40B").Total = .item("40B").Cap1
                Else
                    ' Absence days are DAUS minus DIAST, clamped at 0 so that extra DIAST days
                    ' cannot produce a negative count.
                    Dim INASISTENCIA As Double = .item("DAUS").Total - .item("DIAST").Total
                    INASISTENCIA = IIf(INASISTENCIA < 0, 0, INASISTENCIA)
                    If IT.ClaveCompania.Trim = "001" And Mid(IT.ClavePuesto.Trim, 1, 3) = "188" Then
                        .item("40B").Total = 300
                    End If
                    If IT.ClaveCompania.Trim = "001" And Mid(IT.ClavePuesto.Trim, 1, 3) = "187" Then
                        .item("40B").Total = 200
                    End If
                    If IT.ClaveCompania.Trim = "001" And Mid(IT.ClavePuesto.Trim, 1, 2) = "32" Then
                        .item("40B").Total = 200
                    End If
                    ' In company 001, any absence at all cancels the 300 or 200 set above for
                    ' these three position prefixes.
                    If IT.ClaveCompania.Trim = "001" And (Mid(IT.ClavePuesto.Trim, 1, 3) = "188" Or Mid(IT.ClavePuesto.Trim, 1, 2) = "32" Or Mid(IT.ClavePuesto.Trim, 1, 3) = "187") AndAlso INASISTENCIA > 0 Then
                        .item("40B").Total = 0
                    End If
                    ' This rule checks the branch as well as the company and position, and it runs
                    ' after the absence rule, so its 100 is paid regardless of absences.
                    If IT.ClaveCompania.Trim = "005" And IT.ClaveSucursal.Trim = "012" And Mid(IT.ClavePuesto.Trim, 1, 3) = "188" Then
                        .item("40B").Total = 100
                    End If
                End If

                ' Unlike p_40_PremioPuntualidad, this premium adds its full amount to PGR1.
                .item("PGR1").Total += .item("40B").Total

                .item("40B").Exento = 0
                .item("40B").Gravado = .item("40B").Total - .item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computed the same way as the punctuality premium, except that workers outside category C
    ''' have the Sc parameter checked before Sp. An Sc of 150 with 15 DVIG days and no DAUS days
    ''' gives 150 / 15 × 15 = 150, before the UMA × DNOM ceiling.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim UMA As Double = IIf(mCONCEPTOS.item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mPREMIOD As Double = IIf(mCONCEPTOS.item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DNOM As Double = mCONCEPTOS.item("DNOM").Total
            Dim EXENTO As Double = UMA * DNOM

            With mCONCEPTOS.item("41")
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
                            .Total = UMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = UMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        End If
                    End If
                    If .Total >= EXENTO Then
                        .Total = EXENTO
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
