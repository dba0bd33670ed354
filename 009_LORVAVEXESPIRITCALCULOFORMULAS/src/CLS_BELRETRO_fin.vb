Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_BELRETRO_fin
    Inherits CLS_BELRETRO

    Dim OPERACION As String

    ''' <summary>
    ''' Overtime for the settlement. Concepts 10, 17 and 18 share one exempt ceiling, so their
    ''' blocks must stay in this order, while 11 is always fully taxable. Taxable parts are
    ''' added to PGR1, which is never reset here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Inicializa variables usadas
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Conceptos validos
                Dim DobleCaptura As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 is a count that gets priced, and Cap2 is a direct amount. When both
                    ' are set or both are zero, Total stays at the zero set above. Example:
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 = 300.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Exento_UMA picks which daily base sets the exemption limit for this
                    ' concept.
                    Dim ToperEx As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteEx As Double = ToperEx * 5 * DobleCaptura

                    ' A worker whose daily wage is at or below the base gets the whole amount
                    ' exempt, and nothing goes to PGR1.
                    If mTRABAJADOR.SueldoDiario <= ToperEx Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the base, half the amount is exempt up to LimiteEx and the
                        ' rest is taxable. Example: Total 300 and LimiteEx 1000 give EX10 150
                        ' and PGR1 + 150.
                        If ((.Item("10").Total) / 2) <= LimiteEx Then
                            .Item("EX10").Total = (.Item("10").Total) / 2
                            .Item("PGR1").Total += (.Item("10").Total) / 2
                            .Item("10").Exento = ((.Item("10").Total) / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Example: Total 2400 and LimiteEx 1000 give EX10 1000 and PGR1 +
                            ' 1400.
                            .Item("EX10").Total = LimiteEx
                            .Item("PGR1").Total += (.Item("10").Total - LimiteEx)
                            .Item("10").Exento = LimiteEx
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                If .Item("11").Capturado Then
                    ' Concept 11 has no exemption, so the whole amount is taxable. Example:
                    ' SueldoDiario 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Horas Extras Dobles
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Here Cap1 is multiplied by the full daily wage, not by a wage
                        ' divided by 8. Example: SueldoDiario 400 and Cap1 1.5 give 1200.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim ToperEx As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteEx As Double = ToperEx * 5 * DobleCaptura

                    If mTRABAJADOR.SueldoDiario <= ToperEx Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt ceiling is shared by concepts 10, 17 and 18, so what 10
                        ' already took (EX10) counts before 17 gets its half. Example:
                        ' LimiteEx 1000, EX10 600 and a 17 Total of 1000 give 500 + 600 over
                        ' 1000, so EX17 = 400 and PGR1 grows by 600.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= LimiteEx Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = LimiteEx - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = LimiteEx - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Horas Extras Triples
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Priced the same way as concept 17: Cap1 × SueldoDiario × 2.
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim ToperEx As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteEx As Double = ToperEx * 5 * DobleCaptura

                    If mTRABAJADOR.SueldoDiario <= ToperEx Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' This is the same shared ceiling, now reduced by both EX10 and EX17,
                        ' so 10 and 17 have to be computed before 18.
                        If (((.Item("18").Total / 2) + .Item("EX10").Total) + .Item("EX17").Total) <= LimiteEx Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = ((LimiteEx - .Item("EX10").Total) - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)

                            .Item("18").Exento = ((LimiteEx - .Item("EX10").Total) - .Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' In this branch EX18 never stays at zero or below; it is floored at
                        ' 0.01. The 18.Exento value and the PGR1 addition keep the unfloored
                        ' figure.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, and the caller continues with whatever totals
            ' were set before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium. Cap2 takes precedence over Cap1, and only the Cap1 path applies the
    ''' exclusion lists and the rest-day check.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' The method stops only when no count was entered and the concept is not
                    ' captured. A captured concept with both counts at zero falls through and
                    ' changes nothing.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then Exit Function
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 1000 and PrimaDominical 0.25 give 500.
                        ' With ToperEx 100 the exempt part is 100 × 2 = 200, and PGR1 grows by
                        ' 300.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ToperEx As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The exemption is one ToperEx per Sunday counted, not a single fixed
                        ' amount.
                        If .Item("19").Total > (ToperEx * .Item("19").Cap2) Then
                            .Item("EX19").Total = (ToperEx * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (ToperEx * .Item("19").Cap2))
                            .Item("19").Exento = (ToperEx * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr is a substring test. A key that appears anywhere inside the
                        ' parameter string, even inside a longer key, excludes the worker.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            ' Clearing Capturado tells later steps that no Sunday premium
                            ' applies to this worker.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose rest day is Sunday is excluded. The text must equal
                        ' DOMINGO after trimming.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ToperEx As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (ToperEx * .Item("19").Cap1) Then
                            .Item("EX19").Total = (ToperEx * .Item("19").Cap1)
                            .Item("PGR1").Total += (.Item("19").Total - (ToperEx * .Item("19").Cap1))
                            .Item("19").Exento = (ToperEx * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation. A capture wins. Otherwise key F09 uses the per-company factor
    ''' table, and any other key accrues days from the last anniversary. The resulting days also
    ''' feed DVAC and, when uncaptured, concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        With mTRABAJADOR
            With mCONCEPTOS
                '----- Verificar si Paga Vacaciones Proporcionadas 
                Try
                    If .Item("20A").Capturado Then
                        ' Cap1 is days priced at SueldoDiario; when Cap1 is zero, Cap2 is the
                        ' amount. The result is fully taxable.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else


                        'CALCULO AUTOMATICO
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            Dim Factor_sae As Double = 0
                            ' Counting starts at the most recent anniversary that is not after
                            ' FechaBaja. A termination before this year's anniversary steps
                            ' back one year.
                            Dim dFEcha As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < dFEcha Then dFEcha = DateAdd(DateInterval.Year, -1, dFEcha)

                            ' The count is inclusive: an anniversary and a FechaBaja on the
                            ' same day give 1.
                            Dim Diferencia_Dias As Integer = DateDiff(DateInterval.Day, dFEcha, mFINIQUITO.FechaBaja) + 1
                            Dim Dias_aporta As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            ' Days accrue at PrestacionVacaciones / 365 per calendar day.
                            ' Example: 12 days of entitlement over 73 days give 2.4 days,
                            ' which at SueldoDiario 500 is 1200.
                            Dim Factor_Vaca As Double = Factor_sae + (Dias_aporta * Diferencia_Dias)

                            Dim Monto_Vac As Double = (Factor_Vaca * mTRABAJADOR.SueldoDiario)
                            Dim PrimaVacaciones As Double = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            .Item("20A").Cap1 = Factor_Vaca
                            .Item("20A").Total = Monto_Vac
                            .Item("PGR1").Total += Monto_Vac
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                            ' Resetting 21 here lets the block after the If hand these
                            ' vacation days to the vacation premium.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            ' In the F09 path, whole years of service, at least 1, select the
                            ' factor row.
                            Dim D_anios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' D_anios is Integer, so the quotient is rounded to the nearest
                            ' whole number on assignment (ties to even), and the Truncate
                            ' below sees a whole value. Example: 547 days give 1 and 548 days
                            ' give 2.
                            D_anios /= 365
                            D_anios = Convert.ToInt32(Decimal.Truncate(D_anios))
                            ' Less than a year of service still looks up the first-year row.
                            D_anios = IIf(D_anios <= 0, 1, D_anios)

                            Dim Factor_sae As Double = 0
                            'DIFERENCIAS FACTORES AMP75 , CP72
                            Dim DTFACTORES As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", D_anios)
                            ' Only the first row is read. With no table the factor stays 0 and
                            ' so does the amount. This path adds nothing to PGR1.
                            If Not DTFACTORES Is Nothing Then
                                Dim DRFACTORES As DataRow = DTFACTORES.Rows(0)

                                ' A null column counts as zero days.
                                Factor_sae = IIf(Not IsDBNull(DRFACTORES.Item("VACACIONES_DIF")), DRFACTORES.Item("VACACIONES_DIF"), 0)
                            End If

                            .Item("20A").Cap1 = Factor_sae
                            .Item("20A").Total = Factor_sae * mTRABAJADOR.SueldoDiario

                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If
                    End If

                    ' DVAC carries the vacation days, and the voucher complement, the subsidy
                    ' proration and the housing-credit days read it later.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 gets the vacation days only when the user left it uncaptured
                    ' with Cap1 and Cap3 at zero. Marking it Capturado sends p_21 down the
                    ' captured path.
                    If (mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
                        If (mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If

                Catch ex As Exception : MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' A captured concept, one filled by p_20A, or one with Cap3 set takes the captured
    ''' calculation; otherwise the proportional one runs. p_20A has to run first for its days to
    ''' reach here.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus. The exempt part is limited by a yearly ceiling shared with earlier
    ''' payments through EX30's annual accumulation, and the taxable part goes to PGR2, not
    ''' PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    ' Both Cap1 and Cap2 are amounts here; Cap1 is not priced by the daily
                    ' wage.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Counting starts on 1 January of the current system year, or on
                        ' FechaIngreso when the worker was hired later. The string reads the
                        ' same in day-first and month-first cultures.
                        Dim FECHA_CALCULO As Date = "01/01/" & DateTime.Now.Year.ToString
                        If mFINIQUITO.FechaIngreso >= FECHA_CALCULO Then FECHA_CALCULO = mFINIQUITO.FechaIngreso

                        Dim dtAUSENTISMOS As DataTable = mTRAB.GetAusentismos
                        Dim strSQL As String
                        Dim CantFaltas As Integer = 0
                        If Not dtAUSENTISMOS Is Nothing Then
                            ' DataTable.Select date literals between # signs are
                            ' month/day/year, hence the fixed format. Each matching row of
                            ' type F, P, X or S counts as one absent day.
                            strSQL = "(fecha_ausentismo>=#" & Format(FECHA_CALCULO, "MM/dd/yyyy") & "#) AND " & _
                                     "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                     "(tipo_ausentismo IN ('F','P','X','S'))"
                            CantFaltas = dtAUSENTISMOS.Select(strSQL).Length
                        End If

                        Dim D_AGUI As Integer = DateDiff(DateInterval.Day, FECHA_CALCULO, mFINIQUITO.FechaBaja) + 1
                        D_AGUI = D_AGUI - CantFaltas
                        ' A FechaBaja before the start date gives zero days and no automatic
                        ' bonus.
                        If mFINIQUITO.FechaBaja >= FECHA_CALCULO Then
                            D_AGUI += 1
                        Else
                            D_AGUI = 0
                        End If

                        Dim Dias_aporta As Double = mTRAB.PrestacionAguinaldo / 365
                        ' Example: PrestacionAguinaldo 15 over 73 days gives 3 days, which at
                        ' SueldoDiario 400 is 1200.
                        Dim Factor_Diario As Double = Dias_aporta * D_AGUI
                        Dim Monto_Agui As Double = Factor_Diario * mTRAB.SueldoDiario
                        .Item("30").Cap1 = Dias_aporta * D_AGUI
                        .Item("30").Total = Monto_Agui

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Same whole-year rule as the vacation path: the value is rounded on
                        ' Integer assignment, with a minimum of 1.
                        Dim D_anios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        D_anios /= 365
                        D_anios = Convert.ToInt32(Decimal.Truncate(D_anios))
                        D_anios = IIf(D_anios <= 0, 1, D_anios)

                        Dim DiasFacto_Diferente_aguinaldo As Integer = 0
                        'DIFERENCIAS FACTORES AMP75 , CP72
                        Dim DTFACTORES As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", D_anios)
                        If Not DTFACTORES Is Nothing Then
                            Dim DRFACTORES As DataRow = DTFACTORES.Rows(0)

                            ' A null column counts as zero days.
                            DiasFacto_Diferente_aguinaldo = IIf(Not IsDBNull(DRFACTORES.Item("AGUINALDO_DIF")), DRFACTORES.Item("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiasFacto_Diferente_aguinaldo
                        .Item("30").Total = DiasFacto_Diferente_aguinaldo * mTRAB.SueldoDiario
                    End If
                End If

                ' The yearly ceiling is 30 times the chosen daily base, minus what EX30
                ' already exempted this year, and it never goes below zero. Example: a base of
                ' 100 gives 3000; with 1000 already exempt it leaves 2000, so a bonus of 2500
                ' gives EX30 2000 and PGR2 + 500.
                Dim ToperEx As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                Dim LimiteEx As Double = CDbl(ToperEx - mANUALES.Item("EX30").AcumuladoAnual)

                LimiteEx = IIf(LimiteEx < 0, 0, LimiteEx)

                ' The split applies to captured and computed amounts alike.
                If .Item("30").Total > LimiteEx Then
                    .Item("EX30").Total = LimiteEx
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = LimiteEx
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Severance (32). Key F05 always takes the computed path, even when captured, and prices
    ''' days with Cap3 instead of SueldoDiario, so Cap3 must hold that rate beforehand. The
    ''' exempt/taxable split is done later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                '--- Verificar si Paga Indemnizacion 
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Precedence runs Cap1 days priced at SueldoDiario, then Cap2, then Cap3
                    ' as amounts.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The first nonzero source wins. When none is set, Cap1 and Total keep
                        ' their earlier values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 records the amount as days. With a SueldoDiario of 0 this
                            ' Double division gives an infinite value rather than an
                            ' exception.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            ' Example: IndeminizacionDias 90 and SueldoDiario 400 give 36000.
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If

                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If

                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twenty-days-per-year severance. It is computed only for key F03 or an Antiguedad of 15
    ''' or more; otherwise an uncaptured Total keeps its earlier value. The whole Total is added
    ''' to PGR3 and marked taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim ToperEx As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    '---  Indemnizacion x baja ----
                    Dim IntegraFactor20 As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        IntegraFactor20 = mFINIQUITO.AntiguedadDias
                        IntegraFactor20 = IntegraFactor20 / 365
                        ' A fractional year of 0.49 or more rounds up to the next whole year;
                        ' below that the fraction is kept. Example: 2005 days give 5.49, which
                        ' becomes 6, while 1900 days give 5.21, which stays 5.21.
                        If (IntegraFactor20 - Decimal.Truncate(IntegraFactor20)) >= 0.49 Then
                            IntegraFactor20 = Decimal.Add(Decimal.Truncate(IntegraFactor20), 1)
                        Else
                            IntegraFactor20 = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = IntegraFactor20 * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                    End If
                    ' When both conditions hold this block runs as well and yields the same
                    ' values.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        IntegraFactor20 = mFINIQUITO.AntiguedadDias
                        IntegraFactor20 = IntegraFactor20 / 365
                        If (IntegraFactor20 - Decimal.Truncate(IntegraFactor20)) >= 0.49 Then
                            IntegraFactor20 = Decimal.Add(Decimal.Truncate(IntegraFactor20), 1)
                        Else
                            IntegraFactor20 = mFINIQUITO.AntiguedadDias / 365

                        End If

                        mCONCEPTOS.Item("32A").Cap1 = IntegraFactor20 * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                    End If

                End If
                ' This runs for captured and computed amounts alike, so every call adds 32A to
                ' PGR3 again.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception : MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement gratuity. Only a captured Cap1 amount is used; otherwise Total is left as it
    ''' was. No taxable base is updated here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With

        Catch ex As Exception : MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium. The daily base is capped at twice ToperEx. It is computed for key F03
    ''' or an Antiguedad of 15 or more; otherwise an uncaptured Total is left as it was. No
    ''' taxable base is updated here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim ToperEx As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' A captured Cap1 is days. Example: ToperEx 100 and SueldoDiario 300 give
                    ' a base of 200, so Cap1 12 gives 2400.
                    If mTRABAJADOR.SueldoDiario > (ToperEx * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (ToperEx * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    '---  Indemnizacion x baja ----
                    Dim IntegraFactor20 As Double
                    IntegraFactor20 = mFINIQUITO.Antiguedad
                    ' Years of seniority: a fraction of 0.49 or more rounds up, and anything
                    ' less is dropped. Example: 4.5 becomes 5, and 4.3 becomes 4.
                    If (IntegraFactor20 - Decimal.Truncate(IntegraFactor20)) >= 0.49 Then
                        IntegraFactor20 = Decimal.Add(Decimal.Truncate(IntegraFactor20), 1)
                    Else
                        IntegraFactor20 = Decimal.Truncate(IntegraFactor20)
                    End If

                    If mTRABAJADOR.SueldoDiario > (ToperEx * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Cap1 stores the days per year, not the total days. Example: a base
                        ' of 200, PrimaAntiguedad 12 and 5 years give 12000.
                        mCONCEPTOS.Item("33").Total = ((ToperEx * 2) * mFINIQUITO.PrimaAntiguedad) * IntegraFactor20
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * IntegraFactor20
                    End If

                End If

                ' When F03 and 15 or more years both hold, this repeats the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    '---  Indemnizacion x baja ----
                    Dim IntegraFactor20 As Double
                    IntegraFactor20 = mFINIQUITO.Antiguedad
                    If (IntegraFactor20 - Decimal.Truncate(IntegraFactor20)) >= 0.49 Then
                        IntegraFactor20 = Decimal.Add(Decimal.Truncate(IntegraFactor20), 1)
                    Else
                        IntegraFactor20 = Decimal.Truncate(IntegraFactor20)
                    End If

                    If mTRABAJADOR.SueldoDiario > (ToperEx * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((ToperEx * 2) * mFINIQUITO.PrimaAntiguedad) * IntegraFactor20
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * IntegraFactor20
                    End If

                End If

            End If
        Catch ex As Exception : MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A non-captured 40B keeps the amount an earlier step left, and that amount is still added
    ''' to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception : MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap2 wins over Cap1. The amount is mirrored into 53E and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total 'MOD: 18-07-2022
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception : MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is days priced at SueldoDiario, and the same amount replaces 40B. By
    ''' then p_40B has already added the old 40B to PGR1, so PGR1 receives both the old 40B and
    ''' 41C.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception : MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker savings-fund payout, fully exempt. This step assigns EX44 and 44A adds to it, so
    ''' 44 must run before 44A, and both must run after 42.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' The single-line If makes both assignments conditional. With no 54
                    ' balance, Total and Exento are not reset, and 42 is added to whatever
                    ' they held.
                    If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo : .Exento = mSALDOS.Item("54").Saldo
                    ' The current-period contribution (42) is paid out together with the
                    ' balance.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employer part, under the same rules but with balance 54A. It adds the same 42 amount
    ''' again and accumulates into EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo : .Exento = mSALDOS.Item("54A").Saldo
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Grocery vouchers. The amount is based on days and then capped at the month's ceiling,
    ''' counting what was already paid this month.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim ValeD As Double, Valor_dia As Double
        Dim DiasCalcular As Integer

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                            ' Days come from DVIG alone, DNOM alone, or DNOM when both are
                            ' set; both at zero give 0. Seventh-day and pending days are then
                            ' added.
                            If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                                DiasCalcular = CInt(mCONCEPTOS.Item("DVIG").Total)
                            ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                                DiasCalcular = CInt(mCONCEPTOS.Item("DNOM").Total)
                            ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                                DiasCalcular = CInt(mCONCEPTOS.Item("DNOM").Total)
                            End If
                            DiasCalcular = CInt(DiasCalcular + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)

                            ' The ceiling is 30 × base / 30 × days, which equals base × days.
                            ' Example: a base of 100 and 16 days give 1600.
                            Valor_dia = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

                            Valor_dia /= 30
                            Valor_dia = Valor_dia * DiasCalcular

                            ValeD = 0

                            mCONCEPTOS.Item("45").Total = ValeD
                            If mCONCEPTOS.Item("45").Capturado Then
                                ValeD = mCONCEPTOS.Item("45").Cap1
                                ValeD = mCONCEPTOS.Item("45").Cap2
                            Else
                                Dim FactorVale As Double

                                ' Worker types starting with S use ValesDespensaSp. Example:
                                ' SueldoDiario 400, 16 days and a factor of 0.1 give 640.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    FactorVale = gPARAMS02.ValesDespensaSp
                                Else
                                    FactorVale = gPARAMS02.ValesDespensaCp
                                End If

                                ValeD = CDbl(mTRABAJADOR.SueldoDiario * DiasCalcular * FactorVale)
                            End If

                            mCONCEPTOS.Item("45").Total = ValeD

                            ' The ceiling and rounding apply only to a nonzero amount with no
                            ' Cap2. A Cap2 amount is neither capped nor split into exempt and
                            ' taxable here.
                            If ValeD <> 0 And mCONCEPTOS.Item("45").Cap2 = 0 Then
                                If Valor_dia > 0 Then
                                    If (ValeD + .Item("45").AcumuladoMensual) > Valor_dia Then
                                        ValeD = Valor_dia
                                    End If
                                End If

                                ' Rounding goes half down: a fraction strictly above 0.5
                                ' rounds up, and exactly 0.5 rounds down. Example: 640.5 gives
                                ' 640, and 640.51 gives 641.
                                If (ValeD - Decimal.Truncate(ValeD)) > 0.5 Then
                                    ValeD = Decimal.Add(Decimal.Truncate(ValeD), 1)
                                Else
                                    ValeD = Decimal.Truncate(ValeD)
                                End If

                                ' The exempt test uses 45.Total as assigned before the cap and
                                ' rounding, plus the month-to-date amount, against the
                                ' ceiling.
                                Dim valor_exento As Double = IIf((mCONCEPTOS.Item("45").Total + .Item("45").AcumuladoMensual) <= Valor_dia, mCONCEPTOS.Item("45").Total, Valor_dia)

                                ' The split is stored on concept 49 and EX49, and EX49 is also
                                ' added to EXEN.
                                mCONCEPTOS.Item("EX49").Total = valor_exento
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                                mCONCEPTOS.Item("49").Exento = valor_exento
                                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO

                            ' Zeroed first, so an uncaptured 45A contributes nothing.
                            mCONCEPTOS.Item("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()

                            Dim Dias_mes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            ' Payable days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO.
                            Dim Dias_periodo As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            Dias_periodo -= mCONCEPTOS.Item("DAUS").Total
                            Dias_periodo += mCONCEPTOS.Item("DIASO").Total
                            Dim DiasVales As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            DiasVales -= mANUALES.Item("DAUS").AcumuladoMensual
                            DiasVales += mANUALES.Item("DIASO").AcumuladoMensual
                            ' The monthly ceiling is 30 times the chosen base, rounded to
                            ' whole money with midpoints going to even. Example: a base of
                            ' 108.57 gives 3257.1, which rounds to 3257.
                            Dim vales As Double = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                            vales = Math.Round(vales, 0)
                            If mCONCEPTOS.Item("45A").Capturado Then
                                ' Cap2 is an amount taken as is. Cap1 is a monthly amount
                                ' prorated over 30 days and then capped. Example: a Cap1 of
                                ' 1500 over 20 days gives 1000.
                                If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                                Else
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1 / 30 * Dias_periodo
                                    If mCONCEPTOS.Item("45A").Total > vales Then
                                        mCONCEPTOS.Item("45A").Total = vales
                                    End If
                                End If
                            End If

                            ' The result is fully taxable.
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                            mCONCEPTOS.Item("45A").Exento = 0
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings-box payout. When captured, the first nonzero of Cap1, Cap2 and Cap3 is used. No
    ''' taxable base is updated here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("49Y") Is Nothing Then .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest on the savings box. Only a captured amount is set; otherwise Total keeps its
    ''' earlier value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Z")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception : MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Monthly tax projection for the settlement. Tax and subsidy are computed on the month's
    ''' total taxable income, and the amounts already applied this month are subtracted. PGR1
    ''' must be complete when this runs.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR

            With mCONCEPTOS
                With mPERIODO
                    With mANUALES
                        Dim DiasCot As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1

                        ' These are the days used to prorate a subsidy over a 30-day month.
                        Dim DiasTR As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        '---- LIMITE INFERIOR ----
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim Excedente As Double
                        Dim ExcedenteImporte As Double
                        Dim CreditoMensual As Double

                        Dim ISPT_Periodo As Double
                        Dim TABLA_334 As CLS_TABLAS_IMPUESTOS
                        Dim TABLA_364 As CLS_TABLAS_IMPUESTOS
                        Dim TABLA_364_CRED As CLS_TABLAS_IMPUESTOS

                        Dim dePeriodo As Double
                        ' A captured PGR1 replaces the base outright, with no month-to-date
                        ' added, and it also overwrites PGR1.Total.
                        If mCONCEPTOS.Item("PGR1").Capturado Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            dePeriodo = mCONCEPTOS.Item("PGR1").Total
                        Else
                            dePeriodo = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        ' All three rows are chosen by the same monthly base.
                        TABLA_334 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dePeriodo)
                        TABLA_364 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dePeriodo)
                        TABLA_364_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dePeriodo)


                        If mCONCEPTOS.Item("IMP1").Capturado Then
                            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                        Else

                            LimiteInferior = TABLA_334.LimiteInferior
                            CuotaFija = TABLA_334.CuotaFija
                            ' Excedente is stored as a percentage.
                            Excedente = TABLA_334.Excedente / 100
                            ' Example: base 10000, LimiteInferior 8000, CuotaFija 500 and
                            ' Excedente 20 give 2000 × 0.20 + 500 = 900. With 300 already
                            ' withheld this month, IMP1 = 600.
                            ExcedenteImporte = ((dePeriodo - LimiteInferior) * Excedente) + CuotaFija
                            mCONCEPTOS.Item("IMP1").Total = ExcedenteImporte - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If mCONCEPTOS.Item("CRED").Capturado Then
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                        Else

                            CreditoMensual = TABLA_364_CRED.CuotaFija
                            ' This is the subsidy for the month minus the subsidy already
                            ' granted this month.
                            mCONCEPTOS.Item("CRED").Total = CreditoMensual - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        '----- DIFERENCIA SUBSIDIO -----
                        ISPT_Periodo = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                        ' A positive difference is tax to withhold (51). Otherwise the
                        ' negative difference is prorated by DiasTR / 30 and stored as is in
                        ' 51A, so 51A holds a negative number. Example: −300 over 15 days
                        ' gives −150.
                        If ISPT_Periodo > 0 Then
                            mCONCEPTOS.Item("51").Total = ISPT_Periodo
                            mCONCEPTOS.Item("51A").Total = 0
                        Else
                            mCONCEPTOS.Item("51").Total = 0
                            ISPT_Periodo = (ISPT_Periodo / 30) * DiasTR
                            mCONCEPTOS.Item("51A").Total = ISPT_Periodo
                        End If

                        ' A negative IMP1 means more tax was withheld earlier this month than
                        ' is now due. The excess goes to 800, and both 51 and 51A are cleared.
                        If mCONCEPTOS.Item("IMP1").Total < 0 Then
                            mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = 0
                        End If
                        ' Captured values override the computation. When both 51 and 51A are
                        ' captured, 51A wins because it is checked last.
                        If mCONCEPTOS.Item("51").Capturado Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            mCONCEPTOS.Item("51A").Total = 0
                        End If
                        If mCONCEPTOS.Item("51A").Capturado Then
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            mCONCEPTOS.Item("51").Total = 0
                        End If


                    End With
                End With
            End With

        Catch ex As Exception : MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the voucher amount (45) into 53, never below zero, unless 53 is captured.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                '--- Verificar si debe aplicar el regalo del trimestre
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Savings-fund return: balances 54 and 54A plus twice the current contribution 42, minus
    ''' what 54B already returned this year. Example: 5000 + 5000 + 2 × 200 − 0 = 10400. It runs
    ''' only when a 54 balance exists, and it then reads 54A as well.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim total As Double
        Try
            total = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If

                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + CDbl(mCONCEPTOS.Item("42").Total * 2) - total
                    End If
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Housing-credit deduction. Tipo_mov_infonavit 1 gives zero, and credit types outside 1 to
    ''' 4 leave an uncaptured Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim Descuento_bi As Double
        Dim Diasc_infonavit As Double, Monto_UMA As Double, Monto_Division_credito As Double
        Dim Dias_bimestre As Double
        Dim Descuentos_rows() As DataRow
        Dim VDescuento_infonafit As Double = 0

        Try

            With mPERIODO
                With mTRABAJADOR
                    ' This holds the number of days in the month of FechaInicial. Example: a
                    ' February in a non-leap year gives 28.
                    Dias_bimestre = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                    With mCONCEPTOS.Item("56")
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
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or _
                                    mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                    If mTRABAJADOR.InfonavitProporcional Then
                                        ' In proportional mode the days are
                                        ' DiasCalculoInfonavit minus each absence or
                                        ' incapacity row between FechaIniciaCredito and
                                        ' FechaFinal, floored at zero.
                                        Diasc_infonavit = mTRABAJADOR.DiasCalculoInfonavit
                                        ' faltas, permisos sinsueldo, suspencion
                                        Dim strSQL As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                                                "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                                "(tipo IN ('F','O','P','R','S'))"
                                        ' Quotes in the worker key are doubled so the filter
                                        ' literal stays intact. The dates are written in the
                                        ' dd/MM/yyyy form built here.
                                        Dim Cant_faltas As Integer = gdtFALTAS.Select(strSQL).Length
                                        ' Incapacidades
                                        strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                                 "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                 "(tipo in ('I','M','T'))"
                                        Cant_faltas += gdtINCAPACIDADES.Select(strSQL).Length
                                        Diasc_infonavit -= Cant_faltas
                                        If Diasc_infonavit <= 0 Then
                                            Diasc_infonavit = 0
                                        End If
                                    Else
                                        ' Otherwise the days come from the day concepts of
                                        ' this run.
                                        Diasc_infonavit = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                    End If

                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        ' CDate reads this literal with the current culture,
                                        ' so a day-first date order is required. Credits
                                        ' granted on or before this date use the percentage
                                        ' table.
                                        If CDate(mTRABAJADOR.FechaOtorgamiento) <= CDate("30/1/1998") Then

                                            ' Row selection uses SueldoIntegrado expressed in
                                            ' multiples of the chosen base, with the lower bound
                                            ' exclusive and the upper bound inclusive. Example:
                                            ' SueldoIntegrado 500 and a base of 100 give 5.
                                            Monto_UMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                            'Punto 1 
                                            Monto_Division_credito = mTRABAJADOR.SueldoIntegrado / Monto_UMA

                                            'punto 2
                                            Descuentos_rows = gdtDESCUENTOsINFONAVIT.Select _
                                            ("Rango_inferior < " & Monto_Division_credito & " AND Rango_superior >= " & Monto_Division_credito)

                                            ' With no matching row the percentage stays 0, and
                                            ' so does the deduction.
                                            If Descuentos_rows.Length > 0 Then
                                                ' A ValorCredito of 20, 25 or 30 selects the table
                                                ' column. Any other value is used as the percentage
                                                ' itself.
                                                If mTRABAJADOR.ValorCredito = 20 Then
                                                    VDescuento_infonafit = Descuentos_rows(0).Item("20%")
                                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                    VDescuento_infonafit = Descuentos_rows(0).Item("25%")
                                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                    VDescuento_infonafit = Descuentos_rows(0).Item("30%")
                                                Else
                                                    VDescuento_infonafit = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        Else
                                            VDescuento_infonafit = mTRABAJADOR.ValorCredito
                                        End If
                                        ' Example: 25 %, SueldoIntegrado 500 and 15 days give
                                        ' 25 × 7500 / 100 = 1875.
                                        .Total = VDescuento_infonafit * (mTRABAJADOR.SueldoIntegrado * Diasc_infonavit) / 100

                                        Dim Descuento_CreditoEMP As Double = mTRABAJADOR.SueldoIntegrado
                                        Dim Descuento_porciento As Double = VDescuento_infonafit / 100

                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        ' Type 2 is a fixed monthly amount prorated by days.
                                        ' Example: 1500 in a 30-day month over 15 days gives
                                        ' 750.
                                        .Total = (mTRABAJADOR.ValorCredito / Dias_bimestre) * Diasc_infonavit

                                        Dim Credito_Diario As Double = mTRABAJADOR.ValorCredito / 30

                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                        Monto_UMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' Type 3 is a multiple of the base over the two-month
                                        ' day count, with absence days added back. Example:
                                        ' base 100, ValorCredito 20, Dias_Bim 61, 15 days and
                                        ' no absences give 100 × 20 × 2 / 61 × 15 ≈ 983.61.
                                        .Total = (Monto_UMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * (Diasc_infonavit + mCONCEPTOS.Item("DAUS").Total)
                                        Dim Credito_UMA As Double = (Monto_UMA * mTRABAJADOR.ValorCredito) / 30

                                    End If
                                End If

                            Else
                                .Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("d_56_CreditoInfonavitFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues. The total is reset to zero and then set from a captured Cap1 or the computed
    ''' amount; nothing is computed when DVIG is zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim DIF_IMSS As Double

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    DIF_IMSS = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        If mCONCEPTOS.Item("DVIG").Total <> 0 Then
                            ' And binds tighter than Or. This reads as (category S, a nonzero
                            ' fixed fee and a company outside the list) or (company 005 with a
                            ' branch other than 005), and the second part does not require
                            ' category S.
                            If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) And _
                               ((.ClaveCompania.Trim <> "001") And _
                               (.ClaveCompania.Trim <> "002") And _
                                (.ClaveCompania.Trim <> "003") And _
                                (.ClaveCompania.Trim <> "004") And _
                                (.ClaveCompania.Trim <> "006") And _
                                (.ClaveCompania.Trim <> "012") And _
                                 (.ClaveCompania.Trim <> "009")) Or _
                                  (.ClaveCompania.Trim = "005") And (.ClaveSucursal.Trim <> "005") Then

                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            ElseIf .CategoriaFactor.Trim = "S" Then
                                Dim Dias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                                ' Other category-S workers pay 3 % of the daily wage per
                                ' payable day. Example: SueldoDiario 400 and 10 days give 120.
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * Dias
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception : MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012, category S, and at least one payroll day. It tops
    ''' the month's deductions up to 69; at 69 or more an uncaptured Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A, topping the month's deductions up to 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    End If
                                End If
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when a housing-credit deduction exists in this run. It tops the two-month
    ''' amount up to PolizaSeguroInfonavit. Example: a policy of 15 with 10 already taken gives
    ''' 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    If mCONCEPTOS.Item("56").Total <> 0 Then
                        If mCONCEPTOS.Item("66").Capturado Then
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else : mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If
                        Else
                            If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End If
                    Else
                        mCONCEPTOS.Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception : MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 amount is set; otherwise Total keeps its earlier value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#Region "CONCEPTOS de CALCULO"

    ''' <summary>
    ''' Payroll days. A captured DNOM also sets DVIG, and a captured DVIG is copied, so DVIG
    ''' must be computed first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasTrabajados As Double = 0
        Dim DiasVacaciones As Double = 0
        Dim DiasIncapacidades As Double = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DNOM").Capturado Then
                        .Item("DNOM").Total = .Item("DNOM").Cap1
                        .Item("DVIG").Total = .Item("DNOM").Cap1
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        '---- DIAS DE NOMINA 
                        ''-- EXISTEN DOS FORMAS DE PAGO: PAGO MENSUALIZADO
                        If gPARAMS02.PagoVigencia = "SI" Then
                            'Pago proporcional en la VACACIONES
                            .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            ' With PagoVigencia SI the vacation and incapacity locals are
                            ' still zero, so the result is DiasTrabajados − DVAC + SEPD.
                            ' Example: 15 − 3 + 1 = 13.
                            DiasTrabajados = .Item("DNOM").Total
                            'True = No paga el ingreso o baja AUTOMATICO 
                            .Item("DNOM").Total = DiasTrabajados - (DiasVacaciones + DiasIncapacidades) + .Item("SEPD").Total
                        Else
                            'Pago proporcional en la VACACIONES
                            DiasTrabajados = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                            ' Otherwise the value is DiasTrabajados + SEPD − (DVAC + DIASC),
                            ' floored at zero, and then the absence days are subtracted.
                            ' Example: 15 + 0 − (2 + 1) = 12, and 2 absence days leave 10.
                            DiasVacaciones = .Item("DVAC").Total + .Item("DIASC").Total
                            DiasIncapacidades = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            'True = No paga el ingreso o baja AUTOMATICO
                            .Item("DNOM").Total = DiasTrabajados - DiasVacaciones

                            If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                            ' The absence totals are mirrored into Cap1, and DAUS is rebuilt
                            ' from the eight absence types, replacing any earlier value.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total

                            .Item("DIASM").Cap1 = .Item("DIASM").Total

                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                        End If

                    End If

                    ' Subtracting DAUS can push the value below zero again.
                    If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DtrVac As Double = 0
        Dim DtrIncapDE As Double = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' Counts the days not worked but accounted for elsewhere:
                            ' vacation, paid leave, and the DPXP, DMAT and DDEF days.
                            DtrVac = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total
                            DtrIncapDE = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' Example: 15 days worked, 3 vacation and 1 paid leave give 11.
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - DtrVac

                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' With PagoVigencia NO, a category starting with Q and 15 or
                                ' more of these absence days sets DVIG to 15.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And DtrIncapDE >= 15 Then
                                    .Item("DVIG").Total = 15
                                End If
                            End If

                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dIncapD As Integer = 0
                        Dim strSQL As String

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            Dim FI As Date, FF As Date
                            ' TipoCorteIncapacidades A uses the cut-off dates, and anything
                            ' else uses the period dates. A last movement inside the window
                            ' moves its start up to that date.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FI = mPERIODO.FechaCorteInicial
                                FF = mPERIODO.FechaCorteFinal
                            Else
                                FI = mPERIODO.FechaInicial
                                FF = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then FI = mTRABAJADOR.FechaUltimoMov

                            Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos
                            If Not dtAUSENTISMOS Is Nothing Then
                                strSQL = "(fecha_ausentismo>=#" & Format(FI, "MM/dd/yyyy") & "#) AND " & _
                                                     "(fecha_ausentismo<=#" & Format(FF, "MM/dd/yyyy") & "#) AND " & _
                                                         "(tipo_ausentismo IN ('I'))"
                                dIncapD = dtAUSENTISMOS.Select(strSQL).Length
                            End If

                            mCONCEPTOS.Item("DINCAP").Total = dIncapD
                        End If

                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dIncapD As Integer = 0
                        Dim strSQL As String


                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' Computed only with PagoVigencia NO; otherwise an uncaptured
                            ' Total keeps its earlier value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FI As Date, FF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FI = mPERIODO.FechaCorteInicial
                                    FF = mPERIODO.FechaCorteFinal
                                Else
                                    FI = mPERIODO.FechaInicial
                                    FF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then FI = mTRABAJADOR.FechaUltimoMov

                                strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and (clasificacion ='M')"
                                dIncapD = gdtINCAPACIDADES.Select(strSQL).Length

                                ' ClaveTipoNomina 1 is capped at 6 days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dIncapD > 6 Then
                                    dIncapD = 6
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = dIncapD
                                mCONCEPTOS.Item("DIASM").Total = dIncapD
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dIncapD As Integer = 0
                        Dim strSQL As String

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            ' Computed only with PagoVigencia NO; otherwise an uncaptured
                            ' Total keeps its earlier value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FI As Date, FF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FI = mPERIODO.FechaCorteInicial
                                    FF = mPERIODO.FechaCorteFinal
                                Else
                                    FI = mPERIODO.FechaInicial
                                    FF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then FI = mTRABAJADOR.FechaUltimoMov

                                strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and (clasificacion ='T')"
                                dIncapD = gdtINCAPACIDADES.Select(strSQL).Length

                                ' ClaveTipoNomina 1 is capped at 6 days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dIncapD > 6 Then
                                    dIncapD = 6
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = dIncapD
                                mCONCEPTOS.Item("DIAST").Total = dIncapD
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DFI As Integer = 0
                        Dim strSQL As String

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FI As Date, FF As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FI = mPERIODO.FechaCorteInicial
                                    FF = mPERIODO.FechaCorteFinal
                                Else
                                    FI = mPERIODO.FechaInicial
                                    FF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then FI = mTRABAJADOR.FechaUltimoMov

                                strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                                DFI = gdtFALTAS.Select(strSQL).Length

                                ' ClaveTipoNomina 1 is capped at 6 days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DFI > 6 Then
                                    DFI = 6
                                End If
                                mCONCEPTOS.Item("DIASF").Cap1 = DFI
                                mCONCEPTOS.Item("DIASF").Total = DFI
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A nonzero Cap1 overrides the calculation even when the concept is
                        ' not captured.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ElseIf gPARAMS02.PagoConfianza Then
                            'Pago proporcional en la VACACIONES
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                ' With PagoConfianza, a worker type other than SA in the
                                ' month-closing period is held to 15 − DVAC when the period
                                ' has at least 15 days and more than 15 were worked.
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            'Pago proporcional en la VACACIONES
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If

                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim MES As Integer
        Dim ANO As Integer
        Dim FECHACORTE1 As Date
        Dim FECHACORTE2 As Date
        Dim strSQL As String
        Dim CONTAUS As Integer

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        MES = CInt(.FechaCorteFinal.Month.ToString) - 1
                        ANO = CInt(.FechaCorteFinal.Year.ToString)

                        If MES <= 0 Then
                            MES = 12
                            ANO -= 1
                        End If

                        FECHACORTE1 = "23/" & MES & "/" & ANO
                        FECHACORTE2 = "22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                        Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos
                        If Not dtAUSENTISMOS Is Nothing Then
                            ' Counts one day per absence row of type F, I, O, P, R, S or PE
                            ' between the cut-off dates. With no table the count stays 0.
                            strSQL = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                     "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                     "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            CONTAUS = dtAUSENTISMOS.Select(strSQL).Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = CONTAUS

                        ' Subtracts from the DVIG already set, so DVIG must be computed
                        ' beforehand and this must run only once per calculation.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TOTAL As Double, Resultado As Double
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode rounds a midpoint to the even neighbour, so 1234.5
                ' gives 1234 and 1235.5 gives 1236. PERC and DEDU must already hold their
                ' final values when this runs.
                TOTAL = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo As Double
                ' The rounding difference is exactly the part dropped from the net. Adding it
                ' to DEDU keeps PERC minus DEDU equal to the rounded TOTA. Example: PERC −
                ' DEDU = 1234.56 gives TOTA 1235 and REDO −0.44, so DEDU falls by 0.44 and the
                ' net reads 1235.
                Redondeo = .Item("TOTA").Total - TOTAL
                '--- redondeada
                Resultado = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Resultado
                .Item("TOTA").Total = TOTAL
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception : MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Delegates the severance exemption split, showing any error instead of stopping the run.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception : MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the settlement in a fixed order over one shared concept collection, and later steps
    ''' read totals set by earlier ones. Each step catches and shows its own errors, so a
    ''' failing step leaves its concepts partly set and the run goes on.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                          ByVal LiqPrestamos As Boolean)
        Try

            '-----ORDEN DEL CALCULO ----
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DVAC runs before DVIG, and DVIG before DNOM, which copies or uses them.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'Percepciones
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime and the other percepciones add their taxable parts to PGR1 before the
            ' tax step reads it.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 20A runs before 21 because it fills concept 21 with the vacation days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The bonus's taxable part goes to PGR2.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' All severance amounts are set before their exemptions are split.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B runs after p_40 and before 41C, which may overwrite the 40B amount after its
            ' PGR1 share has been counted.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 42 runs before 44, 44A and the later savings-fund steps, which add its total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'Proyeccion Impuestos
            Select Case gPARAMS02.ISPTProyectaPeriodo
                ' SI and NOMasSaldoLANRANIASubsidio both use the monthly projection in this class,
                ' while NO uses d_51_ISPT_Proyecta.
                Case ProyectaPeriodo.SI
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case ProyectaPeriodo.NO
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case ProyectaPeriodo.NOMasSaldoLANRANIASubsidio
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing-credit deduction is computed only when there are worked days;
            ' otherwise 56 keeps its earlier value.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 66 additionally requires a nonzero 56.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is summed again after the deduction and provision steps so the final totals
            ' reflect every change made since the first sum.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try

    End Sub

End Class
