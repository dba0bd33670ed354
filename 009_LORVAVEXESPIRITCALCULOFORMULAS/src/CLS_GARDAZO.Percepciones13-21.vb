' Holds payroll concept formulas that price double-paid days, overtime on holidays, Sunday premium
' and vacation pay, and split each amount into exempt and taxed parts. Each p_ method looks up
' concepts in the collection by code and writes their Total, Exento and Gravado fields, and also
' updates companion entries such as EX19, EX21, DVAC, PGR1 and EXEN. The exempt limits come from
' multiples of gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf. p_21 reads the totals of
' concepts 20 and 20A, so those must be calculated first. Errors are shown in a message box and
' are not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_GARDAZO
    Implements I_FORMULARIO

#Region "Funciones"
    ''' <summary>
    ''' Returns four slots: (0) pay at double the daily wage for Dias days, (1) exempt part, (2)
    ''' taxed part, and (3), which is left at 0. MontoAnterior is the amount already treated as
    ''' exempt, and only the rest of the limit is available.
    ''' </summary>
    Public Overridable Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' The exempt limit is 5 times the daily UMA (when ExentoUMA is set) or 5 times the
            ' minimum wage, multiplied by nExentos.
            Dim nEXENTO As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
            ' In VB, TOTAL(3) declares indices 0 to 3, so callers get four elements with unset
            ' slots at 0.
            Dim TOTAL(3) As Double
            TOTAL(0) = TRABAJADOR.SueldoDiario * 2 * Dias
            ' Workers above the minimum wage may exempt only half of the double pay, and only up
            ' to whatever limit is left.
            If TRABAJADOR.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                ' Worked example: wage 300 and Dias 2 give a total of 1200 and a half of 600. With
                ' a limit of 500 and MontoAnterior 0, 600 exceeds 500, so the exempt part is 500
                ' and the taxed part is 1200 - 500 = 700.
                If TOTAL(0) / 2 + MontoAnterior <= nEXENTO Then
                    TOTAL(1) = TOTAL(0) / 2
                    TOTAL(2) = TOTAL(0) / 2
                Else
                    TOTAL(1) = nEXENTO - MontoAnterior
                    TOTAL(2) = TOTAL(0) - nEXENTO + MontoAnterior
                End If
            Else
                ' At or below the minimum wage the whole amount is exempt, and TOTAL(2) stays 0.
                TOTAL(1) = TOTAL(0)
            End If
            Return TOTAL
        Catch ex As Exception
            ' After the message the function reaches End Function without a Return, so the caller
            ' receives Nothing instead of an array.
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same double-pay split as SUB_DESCANSO_, but first decides which daily wage prices
    ''' the holiday. When the worker had a salary change in this period and the first holiday found
    ''' in the cut-off range falls on or before FechaModificacion, the previous salary is used.
    ''' </summary>
    Public Overridable Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nEXENTO As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
            Dim TOTAL(3) As Double

            Dim RowsCambiosSD As DataRow()
            Dim Filtro As String
            ' Defaults to the current wage, and is replaced only by the holiday check below.
            Dim sDiarioFestivo As Double = TRABAJADOR.SueldoDiario
            ' Without a salary movement between the period start and end dates, the holiday table
            ' is not consulted at all.
            If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) Then
                If gdtFESTIVOS IsNot Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                    ' Holidays are matched by month and day from the start cut-off to the end
                    ' cut-off. The built date takes the year of the cut-off whose month it matches.
                    If PERIODO.FechaCorteInicial.Month = PERIODO.FechaCorteFinal.Month Then
                        Filtro = "mes = " & PERIODO.FechaCorteInicial.Month & " AND dia >= " & PERIODO.FechaCorteInicial.Day & " AND dia <= " & PERIODO.FechaCorteFinal.Day
                    Else
                        ' Worked example: cut-offs 25/12 and 07/01 build "(mes = 12 AND dia >= 25)
                        ' OR (mes = 1 AND dia <= 7)". Only the start month and the end month are
                        ' filtered.
                        Filtro = "(mes = " & PERIODO.FechaCorteInicial.Month & " AND dia >= " & PERIODO.FechaCorteInicial.Day & ") OR (mes = " & PERIODO.FechaCorteFinal.Month & " AND dia <= " & PERIODO.FechaCorteFinal.Day & ")"
                    End If
                    RowsCambiosSD = gdtFESTIVOS.Select(Filtro)
                    If RowsCambiosSD.Length > 0 Then
                        ' Only the first matching row is compared. The date is assembled as
                        ' day/month/year text and parsed by CDate.
                        If CDate(RowsCambiosSD(0)("dia").ToString & "/" & RowsCambiosSD(0)("mes").ToString & "/" & If(CInt(RowsCambiosSD(0)("mes")) = PERIODO.FechaCorteInicial.Month, PERIODO.FechaCorteInicial.Year, PERIODO.FechaCorteFinal.Year)) <= TRABAJADOR.FechaModificacion Then
                            sDiarioFestivo = TRABAJADOR.SalarioAnterior
                        End If
                    End If
                End If
            End If
            TOTAL(0) = sDiarioFestivo * 2 * Dias
            ' This test still uses the current SueldoDiario, even when the previous salary priced
            ' the holiday.
            If TRABAJADOR.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                If TOTAL(0) / 2 + MontoAnterior <= nEXENTO Then
                    TOTAL(1) = TOTAL(0) / 2
                    TOTAL(2) = TOTAL(0) / 2
                Else
                    TOTAL(1) = nEXENTO - MontoAnterior
                    TOTAL(2) = TOTAL(0) - nEXENTO + MontoAnterior
                End If
            Else
                TOTAL(1) = TOTAL(0)
            End If
            Return TOTAL
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "Formularios"
    ''' <summary>
    ''' Computes concept 13 from the capture fields in priority order: Cap1 as days at double the
    ''' daily wage (1.5 days at 400 gives 1200), otherwise Cap2, then Cap3 as a direct amount. The
    ''' result goes on the concept object, and the function itself returns nothing.
    ''' </summary>
    Public Function p_13_TurnosDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO13 As CLS_CONCEPTO
            CONCEPTO13 = mCONCEPTOS("13")

            ' When the concept is not captured, Total keeps its existing value and is only
            ' re-split below.
            If CONCEPTO13.Capturado Then
                If CONCEPTO13.Cap1 <> 0 Then
                    CONCEPTO13.Total = CONCEPTO13.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf CONCEPTO13.Cap2 <> 0 Then
                    CONCEPTO13.Total = CONCEPTO13.Cap2
                ElseIf CONCEPTO13.Cap3 <> 0 Then
                    CONCEPTO13.Total = CONCEPTO13.Cap3
                Else
                    CONCEPTO13.Total = 0
                End If
            End If
            ' This concept never has an exempt part, so Gravado always equals Total.
            CONCEPTO13.Exento = 0
            CONCEPTO13.Gravado = CONCEPTO13.Total - CONCEPTO13.Exento
        Catch ex As Exception
            MessageBox.Show("p_13_TurnosDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 17 either from capture or, when it is not captured, from the sum of
    ''' FestivoActual over the overtime collection, priced at double the daily wage. It then applies
    ''' the exemption rule: full exemption for low wages, otherwise half of the total capped at five
    ''' times the reference daily amount.
    ''' </summary>
    Public Overridable Function p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO17 As CLS_CONCEPTO
            CONCEPTO17 = mCONCEPTOS("17")
            Dim uTiempoExtra As CLS_TIEMPoEXTRA
            ' AplicaUma must be exactly "SI" to use the UMA. Any other value uses the minimum
            ' wage.
            Dim MontoUMA As Double = IIf(mCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim CalculaExento As Double = 1
            Dim UTTotal As Double
            ' CalculaExento is fixed at 1 here, so the cap is always 5 times MontoUMA.
            Dim TotalExento As Double = MontoUMA * 5 * CalculaExento
            If CONCEPTO17.Capturado Then
                If CONCEPTO17.Cap1 <> 0 Then
                    CONCEPTO17.Total = CONCEPTO17.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf CONCEPTO17.Cap2 <> 0 Then
                    CONCEPTO17.Total = CONCEPTO17.Cap2
                ElseIf CONCEPTO17.Cap3 <> 0 Then
                    CONCEPTO17.Total = CONCEPTO17.Cap3
                Else
                    CONCEPTO17.Total = 0
                End If
            Else
                ' UTTotal starts at 0 by VB default, so an empty collection gives a total of 0.
                For Each uTiempoExtra In mTIEMPoEXTRA
                    UTTotal = UTTotal + uTiempoExtra.FestivoActual
                Next

                ' Cap1 is overwritten with the summed count, so the computed quantity is kept on
                ' the concept.
                CONCEPTO17.Cap1 = UTTotal
                CONCEPTO17.Total = mTRABAJADOR.SueldoDiario * 2 * UTTotal
            End If

            ' Si el trabajador gana el salario mínimo o inferior , entonces todas las horas extras son exentas
            ' de lo contrario se debe validar hasta las 5 UMA
            If mTRABAJADOR.SueldoDiario <= MontoUMA Then
                CONCEPTO17.Exento = CONCEPTO17.Total
                CONCEPTO17.Gravado = CONCEPTO17.Total - CONCEPTO17.Exento
            Else
                ' Worked example: wage 500 and 2 units give a total of 2000 and a half of 1000.
                ' With MontoUMA 100 the cap is 500, so Exento is 500 and Gravado is 1500.
                If ((CONCEPTO17.Total * 0.5) <= (TotalExento)) Then
                    CONCEPTO17.Exento = CONCEPTO17.Total * 0.5
                    CONCEPTO17.Gravado = CONCEPTO17.Total - CONCEPTO17.Exento
                Else
                    CONCEPTO17.Exento = (TotalExento)
                    CONCEPTO17.Gravado = CONCEPTO17.Total - CONCEPTO17.Exento
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 19 as days times the daily wage times gPARAMS02.PrimaDominical. Each day
    ''' can be exempt up to one reference daily amount, and the exempt figure is mirrored into EX19.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' If Capturado is set while Cap1 and Cap2 are both 0, the block is entered but neither
            ' branch runs, and nothing is changed.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado Then
                Dim nMin As Double
                ' Cap2 takes priority over Cap1 and skips the exclusion checks applied to Cap1.
                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    nMin = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Worked example: 2 days at wage 300 with a factor of 0.25 give 150. The cap
                    ' is 100 × 2 = 200, and 150 is not above it, so all 150 is exempt.
                    If CONCEPTOS("19").Total > (nMin * CONCEPTOS("19").Cap2) Then
                        CONCEPTOS("EX19").Total = (nMin * CONCEPTOS("19").Cap2)
                        CONCEPTOS("19").Exento = (nMin * CONCEPTOS("19").Cap2)
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    ' The worker's code is searched with a comma on each side. Any non-zero InStr
                    ' position counts as a match and drops the concept by clearing Capturado and
                    ' leaving Total unchanged.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") Then
                        CONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        CONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
                        CONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    ' Workers whose first or second rest day is "DOMINGO" get no premium through
                    ' the Cap1 path.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    nMin = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS("19").Total > (nMin * CONCEPTOS("19").Cap1) Then
                        CONCEPTOS("EX19").Total = (nMin * CONCEPTOS("19").Cap1)
                        CONCEPTOS("19").Exento = (nMin * CONCEPTOS("19").Cap1)
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 20 from Cap1 days at the daily wage, otherwise from the amounts in Cap2 or
    ''' Cap3, otherwise from DVAC.Total read as a day count. It is always fully taxed.
    ''' </summary>
    Public Function p_20_Vacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("20").Cap1 <> 0 Then
                CONCEPTOS("20").Total = (CONCEPTOS("20").Cap1 * TRABAJADOR.SueldoDiario)
                ' The captured day count is copied to DVAC.Cap1, so the DVAC concept sees the same
                ' days.
                CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20").Cap1
            ElseIf CONCEPTOS("20").Cap2 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap2
            ElseIf CONCEPTOS("20").Cap3 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap3
            ElseIf CONCEPTOS("DVAC").Total > 0 Then
                CONCEPTOS("20").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVAC").Total
            End If
            CONCEPTOS("20").Exento = 0
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20A from capture, or otherwise as vacation days earned in proportion to the
    ''' days since the last anniversary up to FechaBaja. Either way the amount is added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            Dim PGR1 As CLS_CONCEPTO
            If CONCEPTOS("20A").Capturado Then
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("20A").Cap2 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                Else
                    CONCEPTOS("20A").Total = 0
                End If
                PGR1 = CONCEPTOS("PGR1")
                ' PGR1 is accumulated rather than assigned, so it sums every contribution made to
                ' it during the calculation.
                PGR1.Total = PGR1.Total + CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else
                'NO SE CAPTURO VACACIONES PROPORCIONAL, VERIFICAR KÓMO SE CALCULA O SI NO LLEVA YA LAS VACACIONES PROPORCIONALES
                Dim FechaAni As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < FechaAni Then
                    FechaAni = DateAdd(DateInterval.Year, -1, FechaAni)
                End If
                ' The count includes both ends. Worked example: from 1 March to 30 April DateDiff
                ' gives 60, so nDias is 61.
                Dim nDias As Integer = DateDiff(DateInterval.Day, FechaAni, mFINIQUITO.FechaBaja) + 1
                Dim VACDISFRUTADO As Double
                ' Worked example: 12 days of entitlement and 61 days worked give 12 / 365 × 61 ≈
                ' 2.005 days, which at wage 400 is about 802.19.
                Dim VACDISFRUTADODIASBaja As Double = TRABAJADOR.PrestacionVacaciones / 365 * nDias
                Dim TotalVac As Double = VACDISFRUTADODIASBaja * TRABAJADOR.SueldoDiario
                Dim PrimaBaja As Double = (CONCEPTOS("20A").Total * (TRABAJADOR.PrestacionPrimaVacacional / 100))

                ' Cap1 keeps the fractional day count, so a later capture-style read sees days
                ' rather than money.
                CONCEPTOS("20A").Cap1 = VACDISFRUTADODIASBaja
                CONCEPTOS("20A").Total = TotalVac
                PGR1 = CONCEPTOS("PGR1")
                PGR1.Total = PGR1.Total + TotalVac
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 20A either from Cap1 days at the daily wage or, when not captured, from
    ''' DVAC.Total read as days. The amount is added to PGR1, and all of it is taxed.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("20A").Capturado Then
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20A").Cap1
                Else
                    CONCEPTOS("20A").Total = 0
                    ' Cap1 is 0 in this branch, so DVAC.Cap1 is reset to 0.
                    CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20A").Cap1
                End If
            Else
                ' This depends on DVAC.Total being filled before this method runs.
                CONCEPTOS("20A").Total = mTRABAJADOR.SueldoDiario * CONCEPTOS("DVAC").Total
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
            CONCEPTOS("20A").Exento = 0
            CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses how concept 21 is computed from gPARAMS02.TipoPrimaVacacional: "P" for proportional,
    ''' "A" for anniversary. Any other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 21 as a percentage of the vacation totals (concepts 20 and 20A). Its exempt
    ''' part is limited by an annual allowance of 15 reference daily amounts, reduced by what EX21
    ''' has already accumulated in the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CON21 As CLS_CONCEPTO
            ' nMin is the yearly exempt allowance, for example 15 × 100 = 1500.
            Dim nMin As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim nAcumulado As Double : Dim nEXCENTO As Double
            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * 0.25
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is read as a percentage: a Cap3 of 30 applied to 20 + 20A totalling
                    ' 4000 gives 1200.
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)
                Else
                    CONCEPTOS("21").Total = 0
                End If

            Else
                ' Without capture the premium is 25% of the concept 20 and 20A totals, so those
                ' methods must have run first.
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * 0.25
            End If
            ' Only EX21 is reset. When Total is not positive, Exento and Gravado keep whatever
            ' they already held.
            CONCEPTOS("EX21").Total = 0
            If (CONCEPTOS("21").Total > 0) Then

                If CONCEPTOSANUALES IsNot Nothing Then
                    Dim CON As CLS_CONCEPTO = CONCEPTOSANUALES("EX21")
                    ' In the first period of the year the full allowance is available. Later
                    ' periods subtract the annual amount already accumulated on EX21.
                    If PERIODO.IsAnioInicio Then
                        nAcumulado = nMin
                    Else
                        ' The two values are compared through their string forms, so values that
                        ' print the same count as a fully used allowance.
                        If nMin.ToString() = CON.AcumuladoAnual.ToString() Then
                            nAcumulado = 0
                        Else
                            nAcumulado = nMin - CON.AcumuladoAnual
                        End If
                    End If

                    If (nAcumulado < 0) Then nAcumulado = 0

                    ' Worked example: allowance 1500 with 1200 already used leaves 300. A Total of
                    ' 1000 then gives Exento 300, Gravado 700 and EX21 300.
                    If nAcumulado > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf nAcumulado > 0 Then
                        CONCEPTOS("EX21").Total = nAcumulado
                        ' In this partial case only, the taxed remainder is also added to PGR1.
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - nAcumulado
                        CONCEPTOS("21").Exento = nAcumulado
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = 0
                        CONCEPTOS("21").Exento = 0
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                Else
                    ' Without the annual collection there is no running balance, and the full nMin
                    ' caps the exempt part of this one amount.
                    If nMin > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = nMin
                        CONCEPTOS("21").Exento = nMin
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 21 only in the period whose validation window contains the worker's
    ''' anniversary in the fiscal year. Days and premium percentage are read from dbTIPOSINTEGRACION
    ''' by worker type and seniority, the exemption is capped by the remaining annual allowance, and
    ''' the exempt amount is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CON21 As CLS_CONCEPTO
            Dim RowsDiasVacaciones As DataRow()
            Dim FechaFinCalculoPrima As Date
            Dim nAniosAntiguedad As Double
            Dim nDiasVacaciones As Integer = 0
            Dim nPorcPrima As Integer = 0
            Dim nAcumulado As Double
            Dim nMin As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim TipoPeriodo As String
            Dim PeriodoValido As Boolean = False
            Dim FechaInicioValidacion As Date, FechaFinValidacion As Date
            Dim CalculaPrima As Boolean
            'MULTIARMADO
            Dim FechaAntiguedad As Date = IIf(TRABAJADOR.FechaIngreso = Nothing, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)

            ' In a non-leap period, a 29 February seniority date is moved to 28 February so the
            ' anniversary date below can be built.
            If Not PERIODO.IsBisiesto And FechaAntiguedad.Day.ToString() = "29" And FechaAntiguedad.Month.ToString() = "2" Then
                FechaAntiguedad = FechaAntiguedad.AddDays(-1)
            End If

            ' The anniversary in the fiscal year is kept as day/month/year text and parsed with
            ' CDate when compared.
            Dim FechaCalculoPrima As String = FechaAntiguedad.Day.ToString() & "/" & FechaAntiguedad.Month.ToString() & "/" & PERIODO.Ejercicio.ToString().Trim
            ' With "PA" the window is the payroll period itself, and every period is eligible.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicioValidacion = PERIODO.FechaInicial
                FechaFinValidacion = PERIODO.FechaFinal
                PeriodoValido = True
            End If

            ' With "IM" or "FM" the window is the whole accumulation month, but it qualifies only
            ' in the month's first period ("IM") or last period ("FM").
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaInicioValidacion = CDate("1/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)
                FechaFinValidacion = CDate(PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)
                If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    PeriodoValido = True
                End If
                If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    PeriodoValido = True
                End If
            End If

            ' The worker must have been hired before the window starts, and the anniversary must
            ' fall inside it. Otherwise concept 21 is not recalculated.
            If PeriodoValido And FechaAntiguedad < FechaInicioValidacion And FechaInicioValidacion <= CDate(FechaCalculoPrima) And CDate(FechaFinValidacion) >= CDate(FechaCalculoPrima) Then
                ' Seniority is measured to two months before the period start, truncated and then
                ' increased by 1. Worked example: hired 10/06/2015, period start 01/06/2020, so
                ' 1757 days to 01/04/2020 give 4.81, which becomes 4, then 5.
                nAniosAntiguedad = DateDiff(DateInterval.Day, FechaAntiguedad, PERIODO.FechaInicial.AddMonths(-2)) / 365
                nAniosAntiguedad = Decimal.Truncate(nAniosAntiguedad)
                nAniosAntiguedad += 1

                ' Single quotes in the worker type are doubled for the DataTable filter. If no row
                ' matches, both days and percentage stay 0, and Total becomes 0.
                RowsDiasVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nAniosAntiguedad & "'")
                If RowsDiasVacaciones.Length > 0 Then
                    nDiasVacaciones = RowsDiasVacaciones(0)("dias_vacaciones")
                    nPorcPrima = RowsDiasVacaciones(0)("porcentaje_prima")
                End If
                ' Worked example: 12 days at wage 400 with a 25% premium give 1200.
                CONCEPTOS("21").Total = (nDiasVacaciones * TRABAJADOR.SueldoDiario) * (nPorcPrima / 100)

                If CONCEPTOSANUALES IsNot Nothing Then
                    Dim nEXCENTO As Double
                    Dim CON As CLS_CONCEPTO = CONCEPTOSANUALES("EX21")
                    ' The remaining allowance is worked out as in the proportional method, but
                    ' here no taxed remainder is added to PGR1.
                    If PERIODO.IsAnioInicio Then
                        nAcumulado = nMin
                    ElseIf nMin.ToString().Trim = CON.AcumuladoAnual.ToString().Trim Then
                        nAcumulado = 0
                    Else
                        nAcumulado = nMin - CON.AcumuladoAnual
                    End If

                    If (nAcumulado < 0) Then nAcumulado = 0


                    If nAcumulado > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf nAcumulado > 0 Then
                        CONCEPTOS("EX21").Total = nAcumulado
                        CONCEPTOS("21").Exento = nAcumulado
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf nAcumulado = 0 Then
                        CONCEPTOS("EX21").Total = 0
                        CONCEPTOS("21").Exento = 0
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If

                Else
                    ' Without the annual collection, nMin caps this single amount.
                    If nMin > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = nMin
                        CONCEPTOS("21").Exento = nMin
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            End If

            ' This runs whether or not the anniversary branch ran, adding whatever EX21 holds at
            ' that point to the EXEN running total.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
