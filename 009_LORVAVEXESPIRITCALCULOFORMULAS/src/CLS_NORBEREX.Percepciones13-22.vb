' Works out income items 13 through 22 of a payroll or settlement run: double shifts, the Sunday
' premium, vacations, proportional and unused vacation, the vacation premium, and transport aid.
' Each public method reads the captured inputs of one concept from the shared collection
' (Capturado, Cap1 to Cap3) and writes its Total, Exento and Gravado, and it returns no value.
' Several methods also add to shared concepts such as "PGR1", "EX19", "EX21", "EXEN" and "DVAC",
' so the call order matters: vacation totals must exist before the vacation premium reads them.
' Thresholds come from the global gPARAMS02, and lookups use global data tables. Errors are shown
' in a MessageBox and swallowed.
Option Strict Off
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a four-slot array: slot 0 is the full double pay, slot 1 the exempt part and slot 2
    ''' the taxed part, while slot 3 is never written and stays 0. If an exception occurs, the
    ''' return value is never assigned, so the caller gets Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim SUB_FESTIVO(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim ComparaVariable As Double
                    Dim Dblsueldo As Double

                    ' The daily threshold is the UMA when ExentoUMA is set, otherwise the
                    ' SalarioMinimoDf minimum wage.
                    ComparaVariable = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt ceiling is five daily thresholds per unit of nExentos; for
                    ' example, a threshold of 100 with nExentos 2 gives 1000.
                    Dblsueldo = ComparaVariable * 5 * nExentos

                    Dim mSueldo As Double
                    mSueldo = mTRABAJADOR.SueldoDiario
                    ' When the worker had a movement inside the period, a holiday inside the cut
                    ' window that falls on or before FechaModificacion is paid at SalarioAnterior
                    ' instead of the current daily salary.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        If Not (gdtFESTIVOS Is Nothing) AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                            Dim Descripcion As String
                            Dim mArrRows_Festivo() As System.Data.DataRow
                            ' The filter uses the month and day columns: days from the start cut
                            ' date to the end of its month, or from the start of the end cut month
                            ' to the end cut date. When both cut dates share a month, both must hold.
                            Descripcion = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") " &
                                            IIf(mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month, "AND", "OR") & " (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                            ' The row filter is built from integers only, so no quoting is needed.
                            mArrRows_Festivo = gdtFESTIVOS.Select(Descripcion)
                            If mArrRows_Festivo.Length > 0 Then
                                ' Only the first matching holiday row is checked. Its date is
                                ' rebuilt as day/month in the year of the start cut date before it
                                ' is compared with the modification date.
                                If CDate(mArrRows_Festivo(0).Item("dia").ToString & "/" & mArrRows_Festivo(0).Item("mes").ToString & "/" & mPERIODO.FechaCorteInicial.Year) <= mTRABAJADOR.FechaModificacion Then
                                    mSueldo = mTRABAJADOR.SalarioAnterior
                                End If
                            End If
                        End If
                    End If
                    ' Pay is twice the chosen daily salary for each day; for example, 300 × 2 × 1
                    ' = 600.
                    SUB_FESTIVO(0) = mSueldo * 2 * Dias
                    ' The test uses the current SueldoDiario, even when mSueldo switched to the
                    ' previous salary. A worker earning no more than the threshold gets the whole
                    ' amount as exempt, and slot 2 stays 0.
                    If mTRABAJADOR.SueldoDiario <= ComparaVariable Then
                        SUB_FESTIVO(1) = SUB_FESTIVO(0)
                    ElseIf SUB_FESTIVO(0) / 2 + MontoAnterior <= Dblsueldo Then
                        SUB_FESTIVO(1) = SUB_FESTIVO(0) / 2
                        SUB_FESTIVO(2) = SUB_FESTIVO(0) / 2
                    Else
                        ' Otherwise only the unused ceiling is exempt, floored at 0. With
                        ' MontoAnterior 400: 500 − 400 = 100 is exempt and 600 − 100 = 500 is
                        ' taxed.
                        SUB_FESTIVO(1) = Math.Max(Dblsueldo - MontoAnterior, 0)
                        SUB_FESTIVO(2) = SUB_FESTIVO(0) - SUB_FESTIVO(1)
                    End If
                End With
            End With
            SUB_FESTIVO_ = SUB_FESTIVO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 takes the first non-zero capture. Cap1 counts days paid at double the daily
    ''' salary; for example, 2 days × 300 × 2 = 1200. Cap2 and Cap3 are fixed amounts. If the
    ''' concept is not captured, Total keeps the value it had, and the whole Total is taxable.
    ''' </summary>
    Public Function p_13_TurnosDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With .Item("13")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                    .Exento = 0
                    ' Gravado is recomputed even when nothing was captured, so it always mirrors
                    ' the current Total.
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_TurnosDobles : " & ex.Message)
        End Try
    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The concept is worked out when either count is non-zero or it was flagged as
                    ' captured. When it is captured with both counts at zero, no branch below
                    ' changes anything.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        Dim ComparaVariable As Double
                        ' A non-zero Cap2 takes priority and skips every exclusion check that the
                        ' Cap1 path applies.
                        If .Item("19").Cap2 <> 0 Then
                            ' Total is Sundays × daily salary × the PrimaDominical rate; for
                            ' example, 2 × 400 × 0.25 = 200.
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            ComparaVariable = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exemption is capped at one daily threshold per Sunday. With a
                            ' threshold of 100, two Sundays cap it at 200: a total of 250 becomes
                            ' 200 exempt and 50 taxed, while a total of 200 is wholly exempt. EX19
                            ' mirrors the exempt amount.
                            If .Item("19").Total > (ComparaVariable * .Item("19").Cap2) Then
                                .Item("EX19").Total = (ComparaVariable * .Item("19").Cap2)
                                .Item("19").Exento = (ComparaVariable * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' The exclusion parameters are searched as comma-delimited lists.
                                ' Under Option Strict Off, a non-zero InStr position counts as
                                ' True. Entries match only if the list wraps them in commas,
                                ' including the first and last entry. An excluded worker has
                                ' Capturado cleared, and the method leaves without touching any
                                ' totals.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                ' Workers whose rest day is Sunday (DOMINGO) in either slot get no
                                ' Sunday premium.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                                ComparaVariable = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' This applies the same per-Sunday exemption cap as the Cap2 path,
                                ' with Cap1 as the count.
                                If .Item("19").Total > (ComparaVariable * .Item("19").Cap1) Then
                                    .Item("EX19").Total = (ComparaVariable * .Item("19").Cap1)
                                    .Item("19").Exento = (ComparaVariable * .Item("19").Cap1)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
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
    ''' Concept 20 takes the first non-zero source. Cap1 is a number of days, which is also copied
    ''' into DVAC.Cap1. Cap2 and Cap3 are amounts. After those, DVAC.Total is used as a day count.
    ''' If none applies, Total keeps its earlier value, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_20_Vacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If
                    ' Each call adds this total to PGR1 again, so the method should run only once
                    ' per calculation.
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
    ''' When the concept is captured, Cap1 days or a Cap2 amount are used. Otherwise the vacation
    ''' days earned since the last anniversary are prorated from the settlement dates. Either way
    ''' the amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim DiasLaborados As Integer
                    Dim FechaAniversario As Date
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' The count starts from the date fnUltimoAniversario returns for the
                        ' settlement's hire date.
                        FechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If the worker's FechaBaja comes before that anniversary, the count
                        ' starts one year earlier. The count itself runs to the settlement's
                        ' FechaBaja.
                        If mTRABAJADOR.FechaBaja < FechaAniversario Then FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                        ' The day count includes both ends. When that count comes out negative,
                        ' the whole span from hire to leaving is used instead.
                        DiasLaborados = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1
                        If DiasLaborados < 0 Then DiasLaborados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Absence days are subtracted with no lower bound, so heavy absence can
                        ' make the days, and the amount, negative.
                        DiasLaborados -= mTRABAJADOR.DiasAusentismo
                        Dim Dias, Monto As Double
                        ' Entitled days are prorated over 365 days; for example, 12 days of
                        ' entitlement × 146 worked / 365 = 4.8 days, and at a salary of 300 the
                        ' amount is 1440. The prorated days are stored back into Cap1.
                        Dias = (mTRABAJADOR.PrestacionVacaciones / 365) * DiasLaborados
                        Monto = (Dias * mTRABAJADOR.SueldoDiario)
                        .Item("20A").Cap1 = Dias
                        .Item("20A").Total = Monto
                        .Item("PGR1").Total += Monto
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("CLS_NORBEREX_fin.p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' When captured, Cap1 days are paid and also copied into DVAC.Cap1; without Cap1 the total is
    ''' 0 and DVAC.Cap1 gets that 0. When not captured, DVAC.Total is taken as the day count, so
    ''' DVAC must already be computed.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                End If
                ' The amount is always added to PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on TipoPrimaVacacional: "P" runs the proportional method and "A" the anniversary
    ''' method. Any other value computes nothing. Only the proportional method receives Origen, and
    ''' it gets it trimmed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Origen As String)
        With mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    Try
                        'CALCULO DE LA PRIMA VACACIONAL
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            'CALCULO PROPORCIONAL
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES, Origen.Trim)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            'CALCULO POR ANIVERSARIO
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Origen As String)
        With mCONCEPTOS
            Try
                ' The exempt allowance for the vacation premium is 15 daily thresholds, either UMA
                ' or minimum wage.
                Dim EXCedentes As Double = 0
                ' 02/10/2021 | 772 | Exento de prima vacacional
                Dim Exentos As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is a number of days paid at 25% of the daily salary; for example,
                        ' 12 × 300 × 0.25 = 900.
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of the vacation totals of concepts 20 and 20A, so
                        ' those must be computed first.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    Dim Num_Dias As Integer = 0
                    ' Only when Origen is "N" is the NUMPRIMA day count read from gdtPRIMAVACAANTI
                    ' for this worker, using the first row found. A null value counts as 0, and
                    ' the worker key has its quotes doubled for the filter.
                    If Origen = "N" Then
                        Dim Filtro As String = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                        Dim mArrRows() As DataRow
                        mArrRows = gdtPRIMAVACAANTI.Select(Filtro)
                        If mArrRows.Length > 0 Then Num_Dias = IIf(Not IsDBNull(mArrRows(0).Item("NUMPRIMA")), mArrRows(0).Item("NUMPRIMA"), 0)
                    End If
                    ' A positive day count is stored in Cap1 and paid at 25% of salary per day.
                    ' Otherwise the premium is 25% of the 20 plus 20A totals.
                    If Num_Dias > 0 Then
                        .Item("21").Cap1 = Num_Dias
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                    Else
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    End If
                End If
                ' EX21 is cleared before the split, so a zero total leaves nothing exempt.
                .Item("EX21").Total = 0
                'RESTO DEL CALCULO.
                If .Item("21").Total > 0 Then
                    ' With annual concepts supplied, the allowance is whatever of the 15-threshold
                    ' cap the year's accumulated EX21 has not yet used, or the full cap in the
                    ' first period of the year. For example, a cap of 1500 with 1000 accumulated
                    ' leaves 500, so a premium of 800 splits into 500 exempt and 300 taxed.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim Concepto As CLS_CONCEPTO
                        Dim MontoEXento As Double = 0
                        Concepto = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            MontoEXento = Exentos
                        Else
                            ' Equal values are detected by comparing their string forms; any other
                            ' difference is subtracted, and a negative result is floored at 0
                            ' below.
                            If Exentos.ToString = Concepto.AcumuladoAnual.ToString Then
                                MontoEXento = 0
                            Else
                                MontoEXento = Exentos - Concepto.AcumuladoAnual
                            End If
                        End If
                        If MontoEXento < 0 Then MontoEXento = 0
                        If MontoEXento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf MontoEXento > 0 Then
                            .Item("EX21").Total = MontoEXento
                            .Item("21").Exento = MontoEXento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total
                        End If
                    Else
                        ' Without annual data, the full 15-threshold cap applies regardless of
                        ' earlier payments. Only on this path is the taxed excess added to PGR1.
                        If Exentos < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = Exentos
                            .Item("PGR1").Total += .Item("21").Total - Exentos
                            .Item("21").Exento = Exentos
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim NumDias As Integer = 0
                Dim NumPorcentaje As Integer = 0
                Dim DblAntiguedad As Double
                Dim mArrRows() As System.Data.DataRow
                Dim ComparaVariable As String
                Dim exentos, montoexento As Double
                Dim FechaAniversario, FechaCInicio, FechaCFin As Date
                Dim FechaValido As Boolean = False
                ' As in the proportional method, the allowance is 15 daily thresholds.
                exentos = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A hire date left at the default Date value falls back to FechaAlta.
                FechaAniversario = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' A 29 February anniversary moves to the 28th when the period is not a leap year,
                ' so that the date string built next can be parsed.
                If mPERIODO.IsBisiesto = False And FechaAniversario.Day.ToString = "29" And FechaAniversario.Month.ToString = "2" Then FechaAniversario = FechaAniversario.AddDays(-1)
                ' This builds the anniversary as a day/month string in the fiscal year
                ' (Ejercicio), later read with CDate.
                ComparaVariable = FechaAniversario.Day.ToString & "/" & FechaAniversario.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                ' "PA" checks the period's own dates and always qualifies. "IM" and "FM" check the
                ' whole accumulation month (MesAcumula), and qualify only in the month's first or
                ' last period respectively. Any other setting never qualifies.
                Select Case gPARAMS02.Frecuencia_PrimaVac.Trim
                    Case "PA"
                        FechaCInicio = mPERIODO.FechaInicial
                        FechaCFin = mPERIODO.FechaFinal
                        FechaValido = True
                    Case "IM", "FM"
                        FechaCInicio = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        FechaCFin = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then FechaValido = True
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then FechaValido = True
                End Select

                ' The premium is paid only when the hire date is earlier than the window start and
                ' the anniversary falls inside the window, ends included.
                If FechaValido And FechaAniversario < FechaCInicio And FechaCInicio <= CDate(ComparaVariable) And FechaCFin >= CDate(ComparaVariable) Then
                    'IMPORTANTE
                    'SE ENCONTRÓ UNA FECHA QUE ES MENOR A LA FECHA QUE SE ESTA PROCESANDO,
                    'CUANDO LA FECHA TERMINADA SEA MENOR SIGNIFICA QUE
                    'YA TIENE DERECHO AL PAGO DE SU PRIMA VACACIONAL
                    DblAntiguedad = DateDiff(DateInterval.Day, FechaAniversario, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    'CONVIERTE EL ENTERO
                    DblAntiguedad = Convert.ToDouble(Decimal.Truncate(CDec(DblAntiguedad)))
                    ' Seniority counts days from hire to two months before the period start,
                    ' divides by 365, truncates, then adds 1. For example, hire on 15/3/2015 with
                    ' a period starting 1/3/2024 gives 3214 days, then 8.8, then 8, then 9.
                    DblAntiguedad += 1
                    ' The vacation days and premium percent come from the first row matching the
                    ' worker type and seniority. Seniority is compared as text. With no row, both
                    ' stay 0, and the premium is 0.
                    mArrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & DblAntiguedad & "'")
                    If mArrRows.Length > 0 Then
                        NumDias = CInt(mArrRows(0).Item("dias_vacaciones"))
                        NumPorcentaje = CInt(mArrRows(0).Item("porcentaje_prima"))
                    End If
                    ' For example, 12 days × 300 salary × 25% = 900.
                    .Item("21").Total = NumDias * mTRABAJADOR.SueldoDiario * (NumPorcentaje / 100)
                    'RESTO DEL CALCULO.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim Concepto As CLS_CONCEPTO
                        montoexento = 0
                        ' This applies the same rule as the proportional method: the remaining
                        ' yearly allowance, floored at 0, caps the exempt part.
                        Concepto = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            montoexento = exentos
                        Else
                            If exentos.ToString.Trim = Concepto.AcumuladoAnual.ToString.Trim Then
                                montoexento = 0
                            Else
                                montoexento = exentos - Concepto.AcumuladoAnual
                            End If
                        End If
                        If montoexento < 0 Then montoexento = 0
                        If montoexento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf montoexento > 0 Then
                            .Item("EX21").Total = montoexento
                            .Item("21").Exento = montoexento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf montoexento = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data, the full cap applies, and the taxed excess is added
                        ' to PGR1.
                        If exentos < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = exentos
                            .Item("PGR1").Total += .Item("21").Total - exentos
                            .Item("21").Exento = exentos
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' EX21 is added to EXEN on every call, even when no anniversary fell in the
                ' window. In that case this method never reset EX21, so whatever value it already
                ' held is added.
                .Item("EXEN").Total += .Item("EX21").Total
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' When captured, Cap1 days × salary × the Cap2 percent apply only if both are non-zero; for
    ''' example, 10 × 300 × 25/100 = 750. Otherwise a non-zero Cap3 amount is used. If neither
    ''' applies, Total keeps its earlier value.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = (.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' Whatever Total holds is added to PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            Catch ex As Exception
                MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 22 takes the first non-zero of Cap1, Cap2 and Cap3, all as plain amounts. It is
    ''' fully taxable and, unlike the vacation concepts, is not added to PGR1.
    ''' </summary>
    Public Function p_22_AyudaTransporte(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With .Item("22")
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
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_AyudaTransporte : " & ex.Message)
        End Try
    End Function

End Class
