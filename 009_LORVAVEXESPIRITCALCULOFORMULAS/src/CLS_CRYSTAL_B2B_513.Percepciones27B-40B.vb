' Works out pay concepts held in a shared concept collection keyed by codes such as "27B", "30" or
' "40B". Each method sets a concept's Total, either from its captured values (Capturado, Cap1 to
' Cap3) or from a formula. It then splits Total into Exento and Gravado, where Gravado is always
' Total minus Exento. Most methods also add the taxable part to the accumulator concepts "PGR1" or
' "PGR2" with +=, so each method must run once per calculation. Formula inputs such as "DNOM",
' "DPEND", "DVIG" and "DAUS" must already hold their totals. Any exception is only shown in a
' message box, so a failed method can leave a concept partly written.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO
    ''' <summary>
    ''' Total is not zeroed first, unlike most methods here, so when the concept is not captured the
    ''' value Total already held is what gets added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' Exento is always zero here, so the whole Total is taxable and all of it is added
                ' to PGR1.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept contributes nothing to PGR1 rather
    ''' than a value left over from before.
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
    ''' Same pattern as 27D: zero, take Cap1 if captured, add all of it to PGR1 as taxable.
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
    ''' Same pattern as 27D for concept "28", with the full amount going to PGR1.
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
    ''' Fills concept "29" like the methods above but never adds it to PGR1 or PGR2;
    ''' p_29_OTRAS_PERCEPCIONES_ also writes "29" and does add it.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Same pattern as 27D for concept "29B", with the whole amount added to PGR1.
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
    'P29: VER: 05.07.13
    'pgr1, pgr2,pgr3
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The Capturado flag is ignored and the first non-zero of Cap1, Cap2 and Cap3
                ' wins; e.g. Cap1=0, Cap2=500, Cap3=200 gives 500. If all three are zero, Total
                ' keeps its earlier value and that value is still added to PGR1.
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
    'p30,"EX30","PGR2"
    'EX30
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 counts days paid at SueldoDiario and Cap2 is a direct
                ' amount. When not captured, Cap1 is still treated as days, e.g. 15 days at 400
                ' gives 6000.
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
                'aque va visita EX30

                Dim Exento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' The yearly exempt limit is 30 times the daily UMA or minimum wage, depending on
                ' Exento_UMA, less what EX30 has already accumulated this year in mANUALES. The
                ' equality test compares the two doubles as text, so matching values give exactly
                ' zero left.
                If CStr(Exento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    Exento = 0
                Else
                    Exento -= mANUALES("EX30").AcumuladoAnual
                End If

                ' Clamps a negative remainder to zero, which happens once the year's EX30
                ' accumulation is over the limit.
                Exento = IIf(Exento <= 0, 0, Exento)


                ' With UMA 100 the limit is 3000; if 1000 is already accumulated, 2000 remains. A
                ' Total of 5000 then gives EX30 2000, adds 3000 to PGR2, and leaves Gravado 3000.
                ' A Total at or under 2000 is fully exempt and adds 0 to PGR2.
                If .Item("30").Total > Exento Then
                    .Item("EX30").Total = Exento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                End If
                .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, the exempt limit here is not reduced by the yearly accumulation,
    ''' mANUALES is not read, and nothing is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim p As CLS_PERIODO = mPERIODO

                Dim Antiguedad As Integer
                Dim d_vaca As Double

                Dim Exento As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' Counts the days in the month of the period's start date; it is used only to
                ' decide the extra day below.
                Dim d_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim note As Integer

                ' A captured Cap1 is taken as the amount itself, not as days.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If Exento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Exento
                        .Item("30").Gravado = .Item("30").Total - Exento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    note = 0
                    ' Adds one extra day only when all of these hold: the month has 31 days, the
                    ' period category starts with "Q", the period is flagged as month end, the
                    ' worker type starts with "C", and PagoConfianza is set.
                    If d_mes = 31 And Mid(p.Categoria, 1, 1) = "Q" And p.IsMesFin = True And Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then note = 1
                    ' Completed years plus one: the first year is 1, and a hire in December stays
                    ' at 1 until the next December.
                    Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Finds the rows for this worker type and seniority and uses the first match.
                    ' If no row matches, d_vaca stays 0 and the computed Total is 0.
                    Dim ROWS_VACA() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                    If ROWS_VACA.Length > 0 Then
                        ' Turns the yearly days into a per-day rate, e.g. 15 days gives 15/365,
                        ' about 0.0411.
                        d_vaca = CInt(ROWS_VACA(0)("dias_aguinaldo")) / 365
                    End If

                    ' The rate overwrites Cap1, so Cap1 no longer holds a captured value after an
                    ' uncaptured run.
                    .Item("30").Cap1 = d_vaca
                    ' With rate 15/365, DNOM 15, DPEND 0, the extra day of 1 and SueldoDiario 365,
                    ' Total is 15/365 × 16 × 365 = 240.
                    .Item("30").Total = d_vaca * (.Item("DNOM").Total + .Item("DPEND").Total + note) * t.SueldoDiario

                    ' The amount is exempt up to the 30-day limit and the rest is taxable. EX30
                    ' mirrors the exempt part.
                    If Exento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Exento
                        .Item("30").Gravado = .Item("30").Total - Exento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    'P31: VER: 05.07.13
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, or 0 if all
                ' three are zero. When not captured, Total keeps whatever it already held.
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
                ' The exempt limit is 15 times the daily UMA or minimum wage and is not reduced by
                ' earlier payments in the year.
                Dim Exento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' With UMA 100 the limit is 1500; a Total of 2000 gives EX31 1500, adds 500 to
                ' PGR2, and leaves Gravado 500.
                If .Item("31").Total > Exento Then
                    .Item("EX31").Total = Exento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = Exento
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
    'P31: VER: 05.07.13
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is not reset, so an uncaptured concept passes its previous Total into PGR1
                ' as fully taxable.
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
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is preferred over Cap2, and all zeros give 0. An uncaptured concept keeps
                ' its prior Total.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' The whole amount counts as taxable and goes to PGR2 rather than PGR1.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    'P40: VER: 05.07.13
    'VER: (I540 I541)
    'Se agregó campo AplicaUMA en la tabla TDNOMI_CONCEP
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' AplicaUma must be exactly the text "SI" to use the UMA; any other value selects
                ' the minimum wage.
                Dim UMA As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA30 As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SUELDO_MENSUAL As Double = mCONCEPTOS("DNOM").Total
                ' Upper limit for the computed premium: the daily rate times the DNOM total, e.g.
                ' 100 × 15 = 1500.
                Dim TOTAL_PERC As Double = UMA * SUELDO_MENSUAL

                With mCONCEPTOS.Item("40")
                    ' Captured values use the first non-zero of Cap1, Cap2 and Cap3 and skip the
                    ' TOTAL_PERC limit.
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
                        ' Category "C" uses the Cp factor (rate × factor × days) or, failing that,
                        ' the fixed Cc amount. Other categories use Sp the same way or Sc spread
                        ' over 15 days. Days are DVIG − DAUS + DPEND. E.g. UMA 100, Cp 0.1, DVIG
                        ' 15, DAUS 2 gives 130; Sc 300 with 13 days gives 260. If no parameter is
                        ' positive, Total keeps its earlier value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = UMA * gPARAMS02.PremioPuntualidadCp * _
                                    (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = UMA * gPARAMS02.PremioPuntualidadSp * _
                                    (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * _
                                    (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If
                        If .Total >= TOTAL_PERC Then
                            .Total = TOTAL_PERC
                        End If
                    End If
                    ' The premium is fully taxable but is not added to PGR1 or PGR2 here.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim AUSENTI_DIAST As Double
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absence days not covered by DIAST, floored at zero, e.g. DAUS 2 and DIAST 3
                    ' gives 0.
                    AUSENTI_DIAST = .Item("DAUS").Total - .Item("DIAST").Total
                    AUSENTI_DIAST = IIf(AUSENTI_DIAST < 0, 0, AUSENTI_DIAST)

                    ' Fixed amounts by job-key prefix apply only for company "001". Workers
                    ' matching no rule keep whatever Total the concept already held.
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 300
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim, 1, 3) = "187" Then .Item("40B").Total = 200
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim, 1, 2) = "32" Then .Item("40B").Total = 200
                    ' Any absence left after the DIAST offset cancels the premium for the three
                    ' company "001" job prefixes. This line runs after the amounts are set, so it
                    ' overrides them.
                    If t.ClaveCompania.Trim = "001" And _
                        (Mid(t.ClavePuesto.Trim, 1, 3) = "188" Or Mid(t.ClavePuesto.Trim, 1, 2) = "32" Or Mid(t.ClavePuesto.Trim, 1, 3) = "187") _
                        AndAlso AUSENTI_DIAST > 0 Then .Item("40B").Total = 0

                    ' A separate rule for company "005", branch "012", job prefix "188"; it cannot
                    ' overlap the "001" rules above.
                    If t.ClaveCompania.Trim = "005" And t.ClaveSucursal.Trim = "012" And Mid(t.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 100
                End If
                ' The whole premium, captured or computed, is taxable and added to PGR1.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
End Class
