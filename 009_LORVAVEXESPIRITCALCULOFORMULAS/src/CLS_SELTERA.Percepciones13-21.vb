' Computes a worker's perception concepts for one payroll period by reading and updating a shared
' concept collection keyed by concept code. Each function takes the captured inputs Cap1 to Cap3
' and the Capturado flag of its concept. It writes that concept's Total, Exento and Gravado, and
' adds the taxable part to the running "PGR1" total; some functions also add the exempt part to
' "EXEN". Exempt caps come from the global gPARAMS02: the daily UMA or the minimum wage, and the
' Sunday premium factor. Order matters: vacation pay ("20") feeds "DVAC", which "20A" reads, and
' the vacation premium reads the totals of "20" and "20A". Every function catches its own
' exceptions, shows them in a message box and returns no value, so a failure leaves the collection
' partly updated and the caller never learns of it.
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms


Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total is days times the daily salary plus a fixed amount; for example, Cap1 = 2,
    ''' SueldoDiario = 300 and Cap2 = 50 give 650. The whole amount is taxable and goes into PGR1.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario + .Item("13").Cap2

                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the amount. If all three are zero, Total
    ''' keeps whatever value it already had, and that value is still added to PGR1.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the taxable amount and Cap2 the exempt amount, and both locals default to 0 when
    ''' their capture is zero. Total is their sum, but only the taxable part goes to PGR1 and only
    ''' the exempt part goes to EXEN; for example, 1000 and 200 give Total 1200, PGR1 +1000 and EXEN
    ''' +200.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cantidad As Double, Exento As Double
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then Cantidad = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then Exento = .Item("14").Cap2

                .Item("14").Total = Cantidad + Exento
                .Item("PGR1").Total += Cantidad
                .Item("EXEN").Total += Exento
                .Item("14").Exento = Exento
                .Item("14").Gravado = Cantidad

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Each double shift is paid at twice the daily salary; for example, Cap1 = 3 and SueldoDiario
    ''' = 250 give 1500. A captured entry with a zero count is forced to 0, and any other path
    ''' multiplies Cap1 as it stands.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 13: days times the daily salary plus a fixed amount, all of it taxable.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario + .Item("16").Cap2

                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 is taken directly as the amount and is fully taxable.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 is taken directly as the amount and is fully taxable.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest days worked pay double the daily salary, plus Cap2 as an extra amount. Half of the
    ''' Total is exempt, capped at 5 times the daily cap when fewer than 2 days are captured and at
    ''' 10 times otherwise. For example, Cap1 = 1, SueldoDiario = 400 and a cap of 100 give Total
    ''' 800; the half is 400, which is under 500, so 400 is exempt.
    ''' </summary>
    Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' AplicaUma is compared with the literal "SI"; any other value falls back to
                    ' the minimum wage.
                    Dim mTOPEEXENTO As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The full Total goes to PGR1 before the exempt part is worked out, so this
                    ' concept's exempt part is still counted there.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (mTOPEEXENTO * 5) Then
                            .Item("17").Exento = (mTOPEEXENTO * 5)
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > (mTOPEEXENTO * 10) Then
                            .Item("17").Exento = (mTOPEEXENTO * 10)
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 takes priority over Cap1 as the number of Sundays. Only the Cap1 path checks the
    ''' exclusion lists and rest days. Exempt is capped at one daily cap per Sunday. This variant
    ''' adds nothing to PGR1 or EXEN; it only fills EX19 and concept 19.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then
                            ' For example, Cap2 = 2, SueldoDiario = 300 and PrimaDominical = 0.25
                            ' give 150. Against a cap of 100 per Sunday (200 in total), all 150 is
                            ' exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim mTOPEEXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mTOPEEXENTO * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mTOPEEXENTO * .Item("19").Cap2)
                                .Item("19").Exento = (mTOPEEXENTO * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr returns a position, and any non-zero position counts as True.
                            ' The key is wrapped in commas, so the parameter lists must start and
                            ' end with a comma for their first and last entries to match.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                ' Clearing Capturado and leaving early keeps Total, Exento and
                                ' Gravado at their previous values for excluded workers.
                                .Item("19").Capturado = False : Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False : Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False : Exit Function
                            ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False : Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim mTOPEEXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mTOPEEXENTO * .Item("19").Cap1) Then
                                .Item("EX19").Total = (mTOPEEXENTO * .Item("19").Cap1)
                                .Item("19").Exento = (mTOPEEXENTO * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses only Cap1 as the number of Sundays, with the same per-Sunday exempt cap as the other
    ''' variant and no exclusion checks. Unlike the other variant, it adds the excess over the cap
    ''' to PGR1 and EX19 to EXEN.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or (.Item("19").Capturado) Then
                        If .Item("19").Cap1 <> 0 Then
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim mTOPEEXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mTOPEEXENTO * .Item("19").Cap1) Then
                                .Item("EX19").Total = (mTOPEEXENTO * .Item("19").Cap1)
                                ' Only the part above the cap is taxable; for example, Total 500
                                ' with a cap of 100 × 2 Sundays adds 300 to PGR1.
                                .Item("PGR1").Total += (.Item("19").Total - (mTOPEEXENTO * .Item("19").Cap1))
                                .Item("19").Exento = (mTOPEEXENTO * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                    ' This line runs outside the If, so EX19 is added to EXEN even when no premium
                    ' was computed here; in that case it adds whatever EX19 already holds.
                    .Item("EXEN").Total += .Item("EX19").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The day count comes from the first non-zero of Cap1, Cap2 and Cap3, and then from the "DVAC"
    ''' total. A captured Cap1 is copied into DVAC's Cap1 and Total, so later steps that read DVAC
    ''' see the same days. The DVAC fallback writes the day count back into Cap1.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' If every source is zero, Total keeps its previous value, which is still
                    ' added to PGR1.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                        .Item("DVAC").Cap1 = .Item("20").Cap1
                        .Item("DVAC").Total = .Item("DVAC").Cap1

                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is captured, it pays Cap1 days and mirrors Cap1 into DVAC's Cap1 (zero
    ''' included). Otherwise it pays DVAC's Total in days, which p_20_VACACIONES_ sets when its own
    ''' Cap1 is non-zero, and records that count in Cap1.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses the premium method from TipoPrimaVacacional: "P" for proportional and "A" for
    ''' anniversary. Any other value computes nothing and leaves concept 21 as it is.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If gPARAMS02.TipoPrimaVacacional = "P" Then

                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then


                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the vacation premium from the seniority table's percentage and then splits it
    ''' against an annual exempt cap of 15 daily caps. When the annual collection is given, the cap
    ''' is reduced by what EX21 has already accumulated in the year.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPorc As Double = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        ' Inside these nested With blocks, a leading-dot .Item binds to the
                        ' innermost block, mCONCEPTOS, not to the annual collection.
                        With mCONCEPTOS
                            Dim mTopeExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim mDiferencia As Double

                            ' Seniority in whole years, plus one. For example, 800 days gives
                            ' 2.19, which truncates to 2 and becomes 3. A start date after the
                            ' period start gives a negative fraction that truncates toward zero,
                            ' which still yields 1.
                            Dim mAntiguedad As Double = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial) / 365
                            mAntiguedad = Decimal.Truncate(CDec(mAntiguedad))
                            mAntiguedad += 1

                            ' The seniority value is compared as a quoted string, such as '3', and
                            ' single quotes in the worker type are doubled for the DataTable
                            ' filter syntax.
                            Dim mWhere As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'"
                            Dim mFilas() As DataRow = dbTIPOSINTEGRACION.Select(mWhere)
                            ' If no row matches, mPorc stays 0, so every percentage-based total
                            ' below becomes 0.
                            If mFilas.Length > 0 Then
                                Dim mDiasVacaciones As Integer = mFilas(0).Item("dias_vacaciones")
                                mPorc = mFilas(0).Item("porcentaje_prima")
                                ' The table stores whole percentages; for example, 25 becomes
                                ' 0.25.
                                mPorc = mPorc / 100
                            End If

                            If .Item("21").Capturado Then
                                ' When captured, Cap1 means days at the table percentage, Cap2 a
                                ' fixed amount, and Cap3 a percentage of the vacation totals. Cap2
                                ' is overwritten with the rate that was used, so a later run with
                                ' the same Cap1 gives the same result.
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * mPorc
                                    .Item("21").Cap2 = mPorc
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    ' This path relies on the totals of "20" and "20A" having been
                                    ' computed first in the same run.
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                    .Item("21").Cap2 = .Item("21").Cap3 / 100
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' Without capture, the premium is the table percentage of both
                                ' vacation totals, and Cap1 records the combined days.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * mPorc
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                                .Item("21").Cap2 = mPorc
                            End If

                            ' A zero or negative Total skips the split, so Exento, Gravado and
                            ' EX21 keep their previous values.
                            If .Item("21").Total > 0 Then

                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    ' Inside this block, .AcumuladoAnual reads the annual EX21,
                                    ' not the period one.
                                    With mCONCEPTOSANUALES.Item("EX21")
                                        If mPERIODO.IsAnioInicio Then
                                            mDiferencia = mTopeExento
                                        ElseIf mTopeExento.ToString = .AcumuladoAnual.ToString Then
                                            mDiferencia = 0
                                        Else
                                            ' For example, a cap of 1500 with 1200 already exempt
                                            ' leaves 300. A Total of 500 then gives 300 exempt,
                                            ' and 200 is added to PGR1.
                                            mDiferencia = mTopeExento - .AcumuladoAnual
                                        End If
                                    End With
                                    If mDiferencia < 0 Then mDiferencia = 0
                                    ' PGR1 is updated only in the partial branch below; the fully
                                    ' exempt branch and the zero-room branch leave it unchanged.
                                    If mDiferencia > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf mDiferencia > 0 Then
                                        .Item("EX21").Total = mDiferencia
                                        .Item("PGR1").Total += (.Item("21").Total - mDiferencia)
                                        .Item("21").Exento = mDiferencia
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    ' Without annual data, each call applies the full cap of 15
                                    ' daily caps; only the excess above it goes to PGR1.
                                    If .Item("21").Total > mTopeExento And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = mTopeExento
                                        .Item("PGR1").Total += (.Item("21").Total - mTopeExento)
                                        .Item("21").Exento = mTopeExento
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


End Class
