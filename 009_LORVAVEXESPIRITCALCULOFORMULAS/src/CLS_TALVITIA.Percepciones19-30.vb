' Computes earnings concepts 19 through 30 for one worker in one pay period: Sunday premium,
' vacation pay, vacation premium, productivity award, other earnings and year-end bonus. Each
' method reads the capture fields of a code-keyed concept collection (Capturado, Cap1, Cap2, Cap3)
' and writes Total. It then splits that Total into Exento and Gravado against limits built from
' the daily UMA or minimum wage in gPARAMS02. Companion keys such as EX19, EX21 and EX30 receive
' the exempt part, while PGR1, PGR2 and EXEN accumulate with += across calls. Order matters: the
' proportional vacation premium reads the totals of 20 and 20A, and vacation pay reads day counts
' from DVAC, DVAA and SEPVA, so those must be filled first. Results go into the collection rather
' than a return value, and each method catches its own exceptions and shows them in a message box.
Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Runs only when the concept was captured or carries a day count. Cap2 takes precedence over
    ''' Cap1, and only the Cap1 path checks the exclusion lists and the rest days. Total is days ×
    ''' daily wage × PrimaDominical factor, and the exempt limit is one daily UMA or minimum wage
    ''' per day. For example, Cap2 = 2, wage 500 and factor 0.25 give 250; with a daily limit of 100
    ''' the cap is 200, so 200 is exempt and 50 taxable.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Plain Or evaluates all three tests, so each concept lookup happens even when the
            ' first test already passes.
            If Not CONCEPTOS("19").Cap1 = 0 Or Not CONCEPTOS("19").Cap2 = 0 Or CONCEPTOS("19").Capturado Then
                Dim SMDF As Double

                ' The Cap2 path applies no worker-type, department, position or rest-day
                ' exclusion.
                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' IIf evaluates both arguments and returns Object; the Exento_UMA flag picks
                    ' which daily limit is used.
                    SMDF = IIf(CONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A Total exactly equal to the cap falls to the Else branch, which exempts the
                    ' whole Total; that gives the same split.
                    If CONCEPTOS("19").Total > SMDF * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").Total = SMDF * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Exento = SMDF * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    ' Each exclusion list is searched for the key wrapped in commas, so "1" does
                    ' not match "10". An entry matches only where the list has a comma on both
                    ' sides of it.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Clearing Capturado leaves Total, Exento and Gravado with whatever values
                        ' they already held.
                        CONCEPTOS("19").Capturado = False
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        CONCEPTOS("19").Capturado = False
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        CONCEPTOS("19").Capturado = False
                    ElseIf TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS("19").Capturado = False
                    Else
                        ' Same calculation and split as the Cap2 branch, using Cap1 as the number
                        ' of days.
                        CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SMDF = IIf(CONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If CONCEPTOS("19").Total > SMDF * CONCEPTOS("19").Cap1 Then
                            CONCEPTOS("EX19").Total = SMDF * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Exento = SMDF * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        Else
                            CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                            CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller continues with any fields
            ' already written before the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Cap1 is a number of days priced at the daily wage and copied into DVAC.Cap1;
    ''' otherwise Cap2 is taken as an amount. When not captured, the days come from DVAC.Total. For
    ''' example, DVAC.Total 6 at a wage of 400 gives 2400, and Cap1 becomes 6.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("20").Capturado = True Then
                If CONCEPTOS("20").Cap1 <> 0 Then
                    CONCEPTOS("20").Total = CONCEPTOS("20").Cap1 * TRABAJADOR.SueldoDiario
                    CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20").Cap1
                Else
                    CONCEPTOS("20").Total = CONCEPTOS("20").Cap2
                End If
            Else
                ' If DVAC.Total is zero or negative, Total keeps its prior value, and the split
                ' below still runs on it.
                Dim DiasVacASP As Double = CONCEPTOS("DVAC").Total
                If DiasVacASP > 0 Then
                    CONCEPTOS("20").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVAC").Total
                    CONCEPTOS("20").Cap1 = CONCEPTOS("DVAC").Total
                End If
            End If
            ' Vacation pay has no exempt part here, so Gravado equals Total.
            CONCEPTOS("20").Exento = 0
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_20_VACACIONES_, using concept 20F and the DVAA day counter instead of 20 and DVAC.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 days are also copied into DVAA.Cap1, keeping the day counter in step
            ' with the amount paid.
            If CONCEPTOS("20F").Capturado = True Then
                If CONCEPTOS("20F").Cap1 <> 0 Then
                    CONCEPTOS("20F").Total = CONCEPTOS("20F").Cap1 * TRABAJADOR.SueldoDiario
                    CONCEPTOS("DVAA").Cap1 = CONCEPTOS("20F").Cap1
                Else
                    CONCEPTOS("20F").Total = CONCEPTOS("20F").Cap2
                End If
            Else
                Dim DiasVacasA As Double = CONCEPTOS("DVAA").Total
                If DiasVacasA > 0 Then
                    CONCEPTOS("20F").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVAA").Total
                    CONCEPTOS("20F").Cap1 = CONCEPTOS("DVAA").Total
                End If
            End If
            CONCEPTOS("20F").Exento = 0
            CONCEPTOS("20F").Gravado = CONCEPTOS("20F").Total - CONCEPTOS("20F").Exento
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike concept 20, a captured Cap1 here is taken directly as the amount. Otherwise
    ''' SEPVA.Total gives the days, which are stored in Cap1 and priced at the daily wage; for
    ''' example, 2 days at 450 give 900. The whole amount is taxable.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("20C").Capturado = True Then
                CONCEPTOS("20C").Total = CONCEPTOS("20C").Cap1
            Else
                Dim DiasPagoSeptimo As Double = CONCEPTOS("SEPVA").Total
                CONCEPTOS("20C").Cap1 = DiasPagoSeptimo
                CONCEPTOS("20C").Total = DiasPagoSeptimo * TRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("20C").Exento = 0
            CONCEPTOS("20C").Gravado = CONCEPTOS("20C").Total - CONCEPTOS("20C").Exento
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The exempt limit is 15 daily UMA or minimum-wage amounts; with a daily value of 100 that is
    ''' 1500. A captured concept is priced here and split against that limit without looking at the
    ''' annual accumulation, and EXEN is not updated. A concept that is not captured goes to the
    ''' helper chosen by TipoPrimaVacacional. Any value other than P, A or C leaves the concept
    ''' untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim SMXDF As Double = IIf(CONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    ' Cap1 is days, and f_pvaca is a percentage; for example, 10 days × 500 ×
                    ' 25/100 gives 1250.
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                Else
                    CONCEPTOS("21").Total = 0
                End If
                ' EX21 is reset first so a zero Total leaves no exempt amount. Exento and Gravado
                ' are not reset in that case.
                CONCEPTOS("EX21").Total = 0
                If CONCEPTOS("21").Total <> 0 Then
                    If SMXDF > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = SMXDF
                        CONCEPTOS("21").Exento = SMXDF
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' The helpers are reached only when Capturado is False, so the proportional helper
                ' always takes its computed branch from here. The captured helper then prices the
                ' concept only when Cap3 is nonzero.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is the vacation premium percentage applied to the combined vacation pay of 20 and 20A,
    ''' so both must be computed first. The exempt part is limited by what remains of the 15-day
    ''' annual allowance after the exempt premium already accumulated in the year. For example, with
    ''' a cap of 1500, 900 already accumulated and a Total of 1000, the remaining 600 is exempt, 400
    ''' is taxable, and PGR1 gains 400.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim ACUMULADO As Double
            Dim SMXDF As Double = IIf(CONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage applied to the combined vacation pay of 20 and 20A.
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)
                Else
                    CONCEPTOS("21").Total = 0
                End If
            Else
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                ' Cap1 records the combined vacation days of 20 and 20A.
                CONCEPTOS("21").Cap1 = CONCEPTOS("20").Cap1 + (CONCEPTOS("20A").Cap1)
            End If

            Dim CONCEPTO_ANUAL As CLS_CONCEPTO
            ' With an annual collection available, the allowance is reduced by the EX21 amount
            ' already accumulated in the year.
            If Not CONCEPTOSANUALES Is Nothing Then
                CONCEPTO_ANUAL = CONCEPTOSANUALES("EX21")
                ' In the first period of the year, the full 15-day cap is available.
                If PERIODO.IsAnioInicio Then
                    ACUMULADO = SMXDF
                Else
                    ' When the text forms of the cap and the accumulated amount match, the
                    ' remaining allowance is set to exactly zero rather than subtracted.
                    If SMXDF.ToString = CONCEPTO_ANUAL.AcumuladoAnual.ToString Then
                        ACUMULADO = 0
                    Else
                        ACUMULADO = SMXDF - CONCEPTO_ANUAL.AcumuladoAnual
                    End If
                End If
                ' Accumulation beyond the cap leaves no remaining allowance instead of a negative
                ' one.
                If ACUMULADO < 0 Then ACUMULADO = 0

                If ACUMULADO > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                ElseIf ACUMULADO > 0 Then
                    CONCEPTOS("EX21").Total = ACUMULADO
                    CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - ACUMULADO)
                    CONCEPTOS("21").Exento = ACUMULADO
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = 0
                    CONCEPTOS("21").Exento = 0
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                ' Without an annual collection, the Total is compared with the full 15-day cap.
                If SMXDF > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - SMXDF)
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = SMXDF
                    CONCEPTOS("21").Exento = SMXDF
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If
            ' EXEN is added to rather than assigned, so it gathers exempt amounts across concepts,
            ' and every call adds once more.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the premium only in the period whose window contains the worker's anniversary in the
    ''' period's year. The days and percentage come from the row for the worker type and seniority
    ''' in dbTIPOSINTEGRACION. The start date is FechaIngreso, or FechaAlta when FechaIngreso is
    ''' Date.MinValue. In a non-leap year, a 29 February start is moved to 28 February. The split
    ''' against the annual allowance then follows the proportional helper.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim rows() As DataRow
            Dim ANTIGUEDAD As Double = 0
            Dim DIAS_VAC As Integer = 0
            Dim PORC_PRI_VAC As Integer = 0
            Dim SMXDF As Double = IIf(CONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim ACUMULADO As Double
            Dim FECHAS_DEL_EJERCICIO As Date = IIf(Date.Compare(TRABAJADOR.FechaIngreso, Date.MinValue) = 0, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)

            If Not PERIODO.IsBisiesto And FECHAS_DEL_EJERCICIO.Day.ToString = "29" And FECHAS_DEL_EJERCICIO.Month.ToString = "2" Then
                FECHAS_DEL_EJERCICIO = FECHAS_DEL_EJERCICIO.AddDays(-1)
            End If

            ' The anniversary is kept as a day/month/year string. Building fc_ini and fc_fin and
            ' comparing with this string convert text to Date under the current culture, so the
            ' day-month order depends on that culture.
            Dim FECHA_ANIVERSARIO As String = FECHAS_DEL_EJERCICIO.Day.ToString & "/" & FECHAS_DEL_EJERCICIO.Month.ToString & "/" & PERIODO.Ejercicio.ToString.Trim

            Dim fc_ini As Date
            Dim fc_fin As Date
            Dim variable_fechas_integradas As Boolean = False

            ' PA uses the period's own dates, and every period qualifies.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                fc_ini = PERIODO.FechaInicial
                fc_fin = PERIODO.FechaFinal
                variable_fechas_integradas = True
            End If
            ' IM and FM use the whole accumulation month, from day 1 to Dias_Mes. Only the first
            ' period of the month (IM) or the last (FM) qualifies.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                fc_ini = "1" & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                fc_fin = PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    variable_fechas_integradas = True
                End If
                If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    variable_fechas_integradas = True
                End If
            End If
            ' The worker must have started before the window, and the anniversary must fall inside
            ' it. Otherwise nothing is priced, and EXEN below still adds the EX21 value it finds.
            If variable_fechas_integradas And FECHAS_DEL_EJERCICIO < fc_ini And fc_ini <= FECHA_ANIVERSARIO And fc_fin >= FECHA_ANIVERSARIO Then
                ' Seniority is the number of whole 365-day years from the start date to two months
                ' before the period start, plus one. For example, a start on 15/3/2015 and a
                ' period starting on 1/3/2024 give 3214 days to 1/1/2024, which is 8.8 years,
                ' truncated to 8 and then 9.
                ANTIGUEDAD = DateDiff(DateInterval.Day, FECHAS_DEL_EJERCICIO, PERIODO.FechaInicial.AddMonths(-2)) / 365
                ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD)
                ANTIGUEDAD += 1
                ' Single quotes in the worker type are doubled to keep the DataTable filter
                ' expression valid. Seniority is compared as quoted text.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                ' With no matching row, the days and percentage stay 0, so the premium is 0.
                If rows.Length > 0 Then
                    DIAS_VAC = rows(0)("dias_vacaciones")
                    PORC_PRI_VAC = rows(0)("porcentaje_prima")
                End If
                ' The row values were converted to Integer; for example, 12 days × 500 × 25/100
                ' gives 1500.
                CONCEPTOS("21").Total = DIAS_VAC * TRABAJADOR.SueldoDiario * (PORC_PRI_VAC / 100)
                CONCEPTOS("21").Cap1 = DIAS_VAC

                ' Same remaining-allowance logic as the proportional helper, but none of these
                ' branches touches PGR1.
                If Not CONCEPTOSANUALES Is Nothing Then
                    Dim CONCEPTO_ANUAL As CLS_CONCEPTO
                    CONCEPTO_ANUAL = CONCEPTOSANUALES("EX21")
                    If PERIODO.IsAnioInicio Then
                        ACUMULADO = SMXDF
                    Else
                        If SMXDF.ToString.Trim = CONCEPTO_ANUAL.AcumuladoAnual.ToString.Trim Then
                            ACUMULADO = 0
                        Else
                            ACUMULADO = SMXDF - CONCEPTO_ANUAL.AcumuladoAnual
                        End If
                    End If
                    If ACUMULADO < 0 Then ACUMULADO = 0
                    If ACUMULADO > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf ACUMULADO > 0 Then
                        CONCEPTOS("EX21").Total = ACUMULADO
                        CONCEPTOS("21").Exento = ACUMULADO
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf ACUMULADO = 0 Then
                        CONCEPTOS("EX21").Total = 0
                        CONCEPTOS("21").Exento = 0
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                Else
                    If SMXDF > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = SMXDF
                        ' Without an annual collection, only an amount over the full cap adds its
                        ' taxable excess to PGR1.
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - SMXDF)
                        CONCEPTOS("21").Exento = SMXDF
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            End If
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices the concept only when it is captured or Cap3 is nonzero. If both Cap1 (days) and Cap2
    ''' (percentage) are nonzero, it uses days × wage × percentage; otherwise Cap3 is taken as the
    ''' amount. When neither condition holds, the existing Total is still split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim SMXDF As Double = IIf(CONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim ACUMULADO As Double

            If CONCEPTOS("21").Capturado = True Or Not CONCEPTOS("21").Cap3 = 0 Then
                If Not CONCEPTOS("21").Cap1 = 0 AndAlso Not CONCEPTOS("21").Cap2 = 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)
                Else
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3
                End If
            End If

            If Not CONCEPTOSANUALES Is Nothing Then
                Dim CONCEPTO_ANUAL As CLS_CONCEPTO
                CONCEPTO_ANUAL = CONCEPTOSANUALES("EX21")
                If PERIODO.IsAnioInicio Then
                    ACUMULADO = SMXDF
                Else
                    ' There is no text-equality shortcut here; the accumulated amount is simply
                    ' subtracted from the cap.
                    ACUMULADO = SMXDF - CONCEPTO_ANUAL.AcumuladoAnual
                End If
                If ACUMULADO < 0 Then ACUMULADO = 0

                ' When the remaining allowance is zero, the Else branch records no exempt part and
                ' the whole Total is taxable.
                If ACUMULADO > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = ACUMULADO
                    CONCEPTOS("21").Exento = ACUMULADO
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                If SMXDF > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = SMXDF
                    CONCEPTOS("21").Exento = SMXDF
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is the amount. Otherwise Total keeps its prior value, and the whole of it is
    ''' taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("22").Capturado = True Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            End If
            CONCEPTOS("22").Exento = 0
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 22: a captured Cap1 is the amount, and nothing is exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("29").Capturado = True Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap1
            End If
            CONCEPTOS("29").Exento = 0
            CONCEPTOS("29").Gravado = CONCEPTOS("29").Total - CONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this calculation. Cap1 days are priced at the
    ''' daily wage whether or not the concept is captured; a captured concept can instead use Cap2
    ''' as an amount. The exempt allowance is 30 daily UMA or minimum-wage amounts minus the EX30
    ''' annual accumulation, with no Nothing check on mANUALES. For example, a cap of 3000 with 1000
    ''' accumulated and a Total of 5000 gives 2000 exempt, and 3000 is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim pExento_UMA As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Equal text forms set the remaining allowance to exactly zero; otherwise the
            ' accumulated amount is subtracted.
            If CStr(pExento_UMA) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                pExento_UMA = 0
            Else
                pExento_UMA = pExento_UMA - mANUALES("EX30").AcumuladoAnual
            End If
            ' A negative remainder, from accumulation beyond the cap, is floored at zero.
            pExento_UMA = IIf(pExento_UMA <= 0, 0, pExento_UMA)
            If mCONCEPTOS("30").Total > pExento_UMA Then
                mCONCEPTOS("EX30").Total = pExento_UMA
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = pExento_UMA
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' Here EX30 equals Total, so PGR2 gains zero.
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
