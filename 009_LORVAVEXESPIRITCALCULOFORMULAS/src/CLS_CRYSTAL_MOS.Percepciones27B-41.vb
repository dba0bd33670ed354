' Computes one worker's perception concepts for one period by reading and writing entries of a
' shared concepts collection, keyed by codes such as "27B", "30" or "40". Each method sets the
' concept's Total, either from captured slots (Cap1, Cap2, Cap3) or from a formula. It then splits
' Total into Exento and Gravado, and many methods add an amount into an accumulator entry: PGR1
' for fully taxed concepts, PGR2 for the taxable part of capped ones. Limits come from gPARAMS02
' daily values (UMA_Diario or SalarioMinimoDf), and day counts come from entries DNOM, DPEND,
' DVIG, DAUS and DIAST, which these methods read but never set. Errors are shown in a message box
' and swallowed, so a failure can leave the collection partly updated.
Partial Public Class CLS_CRYSTAL_MOS : Implements I_FORMULARIO

#Region "A+B"

    ''' <summary>
    ''' Unlike most sibling methods, Total is not reset first, so an uncaptured concept keeps
    ''' whatever Total already held and adds it to PGR1 in full. Exento is fixed at 0, making the
    ''' whole amount taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            ' The exception is only displayed; any change made before it, such as the PGR1
            ' addition, stays in place.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Resetting Total to 0 first means an uncaptured concept contributes nothing to PGR1, rather
    ''' than whatever Total held before.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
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
    ''' Same reset, capture and accumulate pattern as p_27D_AYUDA_TRANSPORTE_, here for concept 27E;
    ''' the captured Cap1 is fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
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
    ''' Same reset, capture and accumulate pattern, for concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado = True Then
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
    ''' Same reset, capture and accumulate pattern, for concept 29.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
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
    ''' Same reset, capture and accumulate pattern, for concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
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
    ''' Writes into the same concept 29 that p_29_BONO_ also fills and adds to PGR1. Capturado is
    ''' not checked: the first non-zero of Cap1, Cap2, Cap3 wins, so Cap1 0, Cap2 250, Cap3 400
    ''' gives 250. With all three zero, Total is left unchanged and that value is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    '30 - AGUINALDO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            ' When captured, a non-zero Cap1 is multiplied by the worker's SueldoDiario, otherwise
            ' Cap2 is taken as the amount itself; with both zero, Total is 0. When not captured,
            ' Cap1 is always multiplied by SueldoDiario, so a zero Cap1 gives a zero Total.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' The yearly limit is 30 times the daily UMA or the daily minimum wage, chosen by the
            ' concept's Exento_UMA flag. IIf evaluates both arguments and returns Object,
            ' converted to Double here.
            Dim mTOPE As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The remaining limit is the yearly limit minus the exemption already accumulated in
            ' the annual EX30 entry. When both print the same through CStr, the remainder is set
            ' to exactly 0 rather than to the result of subtracting the two doubles.
            If CStr(mTOPE) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mTOPE = 0
            Else
                mTOPE -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' An accumulated exemption above the limit yields a remainder of 0, never a negative
            ' exemption.
            mTOPE = IIf(mTOPE <= 0, 0, mTOPE)


            ' Example: UMA_Diario 100 with Exento_UMA set gives a limit of 3000. With 1000 already
            ' exempt this year the remainder is 2000, so a Total of 2500 yields EX30 2000, Exento
            ' 2000, Gravado 500, and PGR2 grows by 500.
            If mCONCEPTOS.Item("30").Total > mTOPE Then
                mCONCEPTOS.Item("EX30").Total = mTOPE
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mTOPE
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the remaining limit the whole amount is exempt, so PGR2 grows by 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Variant of p_30_AGUINALDO_ that checks against the full 30-day limit without subtracting the
    ''' annual EX30 accumulation, and never touches PGR2. When not captured, it derives the amount
    ''' from a seniority table.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mVal As Integer, mValm As Integer, mFINMES As Integer
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                ' The two daily values are chosen first and then multiplied by 30, which gives the
                ' same limit as p_30_AGUINALDO_ before its subtraction.
                Dim mTOPE As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' Days in the calendar month of the period's start date, between 28 and 31.
                mFINMES = System.DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                ' A captured concept takes Cap1 as the amount itself, not as a count multiplied by
                ' the daily salary.
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' Strict comparison: a Total equal to the limit goes to the else branch, which
                    ' gives the same outcome, all exempt and Gravado 0.
                    If mTOPE > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mTOPE
                        .Item("30").Gravado = .Item("30").Total - mTOPE
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                Else
                    mValm = 0
                    ' One extra day is added only when the start month has 31 days, the period
                    ' category starts with Q, the period is flagged as month end, the worker type
                    ' starts with C, and PagoConfianza is on. VB And evaluates every condition,
                    ' not just until one fails.
                    If mFINMES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mValm = 1

                    mVal = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim Dias As Double
                    ' The seniority value counts the completed years between hire date and
                    ' period end, plus one, so someone hired in December is still in row 1 by
                    ' January. The worker type has quotes doubled so it cannot break the filter
                    ' string.
                    Dim mWHERE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & mVal & "'")
                    ' With no matching row, Dias stays at its default 0, so Total, Exento and EX30
                    ' all become 0. Only the first matching row is used.
                    If mWHERE.Length > 0 Then
                        ' The table's day count becomes a fraction of a year; CInt rounds the
                        ' stored value to a whole number before the division.
                        Dias = CInt(mWHERE(0)("dias_aguinaldo")) / 365
                    End If
                    ' Cap1 is overwritten with that fraction, so after this runs the slot holds
                    ' the computed factor rather than a captured value.
                    .Item("30").Cap1 = Dias
                    ' Example: 15 days in the table gives 15/365 ≈ 0.041096. With DNOM 15, DPEND 0
                    ' and mValm 1 the base is 16 days, and SueldoDiario 500 gives 0.041096 × 16 ×
                    ' 500 ≈ 328.77.
                    .Item("30").Total = Dias * (.Item("DNOM").Total + .Item("DPEND").Total + mValm) * vTRABAJADOR.SueldoDiario
                    ' Against a limit of 3000, the 328.77 above is fully exempt and Gravado is 0.
                    If mTOPE > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mTOPE
                        .Item("30").Gravado = .Item("30").Total - mTOPE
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
                ' Total is not reset, so an uncaptured concept keeps its previous Total, which is
                ' still capped and split. Captured values take the first non-zero Cap slot, or 0
                ' if none.
                If .Item("31").Capturado = True Then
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

                ' The limit is 15 times the chosen daily value and is not reduced by any annual
                ' accumulation. Example: SalarioMinimoDf 200 gives 3000, so a Total of 5000 yields
                ' EX31 3000 and adds 2000 to PGR2.
                Dim mTOPE As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                If .Item("31").Total > mTOPE Then
                    .Item("EX31").Total = mTOPE
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mTOPE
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
    ''' As in p_27B_AYUDA_GASOLINA_, Total is not reset, so an uncaptured concept adds its previous
    ''' Total to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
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
    ''' The whole Total goes to PGR2 rather than PGR1 and is entirely taxable. An uncaptured concept
    ''' keeps its previous Total, and a captured one takes Cap1, then Cap2, else 0.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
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
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PREMIOS"


    '040 PREMIO DE PUNTUALIDAD
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The daily value is the UMA when AplicaUma is "SI", and the daily minimum wage
                ' otherwise.
                Dim mAUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mPUNTUALIDAD As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap is the daily value times the DNOM days; for example, 100 and 15 give
                ' 1500.
                Dim mTOPE As Double = mAUMA * mDNOM

                With mCONCEPTOS.Item("40")
                    ' Captured amounts take the first non-zero Cap slot and are not limited by the
                    ' cap.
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
                        ' Category C prefers the per-day factor Cp applied to days in force minus
                        ' absences (DVIG − DAUS), then the flat amount Cc. Other categories use
                        ' the factor Sp, then Sc spread over 15 days. If no parameter is positive,
                        ' Total keeps its previous value. Example: daily 100, Cp 0.1, DVIG 15,
                        ' DAUS 2 gives 100 × 0.1 × 13 = 130.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = mAUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mAUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is divided by 15 to get a per-day amount; Sc 150 with 13 days
                                ' gives 10 × 13 = 130.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If

                        End If
                        ' The cap applies only in the computed branch.
                        If .Total >= mTOPE Then .Total = mTOPE

                    End If
                    ' The premium is fully taxable and, unlike the A+B concepts, is not added to
                    ' PGR1 here.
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
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absence days net of DIAST, floored at 0, so only absences beyond DIAST
                        ' cancel the premium.
                        Dim mAUS As Double = (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total)
                        mAUS = IIf(mAUS < 0, 0, mAUS)
                        ' Fixed amounts by company key and position prefix. The checks run in
                        ' order and a later match overrides an earlier one; if none matches, Total
                        ' keeps its previous value.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then mCONCEPTOS.Item("40B").Total = 300
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then mCONCEPTOS.Item("40B").Total = 200
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then mCONCEPTOS.Item("40B").Total = 200
                        ' For company 001 with these position prefixes, any net absence sets the
                        ' premium to 0. Example: position 18805 with DAUS 2 and DIAST 1 gives mAUS
                        ' 1 and Total 0, while DAUS 1 keeps 300.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then If mAUS > 0 Then mCONCEPTOS.Item("40B").Total = 0
                        ' This rule has no absence check, so its 100 stands whatever mAUS is.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then mCONCEPTOS.Item("40B").Total = 100
                    End If

                End With
                ' Runs for captured and computed cases alike, adding the whole premium to PGR1 as
                ' taxable.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad for concept 41: the cap is the daily value times
    ''' DNOM, captured amounts are uncapped, and nothing is added to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mAUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mIASISTENCIA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mTOPE As Double = mAUMA * mDNOM

                With mCONCEPTOS.Item("41")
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

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mAUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For non-C categories the order is reversed from
                            ' p_40_PremioPuntualidad: Sc is checked before Sp, so when both are
                            ' positive Sc wins.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mAUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Example: Sc 150 with DVIG 15 and DAUS 2 gives 10 × 13 = 130, below a cap
                        ' of 100 × 15 = 1500, so it stays 130.
                        If .Total >= mTOPE Then .Total = mTOPE
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


#End Region

End Class
