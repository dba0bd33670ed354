' Computes the earnings and other-payment lines of one worker's payroll for one period. Each
' method reads captured inputs (Cap1, Cap2, Cap3, Capturado) from a concept in mCONCEPTOS keyed by
' its code, and writes back Total, Exento and Gravado. The concept collection is shared state.
' Several methods add into running sums such as PGR1 and EXEN with +=, so each must run once per
' calculation. Others read totals that earlier steps must already have filled, such as DVAC, DNOM,
' 20 and 20A. p_21_PRIMA_VACACIONAL_ picks one of three variants that share the same exempt-limit
' logic, and each method catches its own errors and shows them in a message box.
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Pays concept 19 as days times SueldoDiario times gPARAMS02.PrimaDominical, splitting it into
    ''' an exempt part capped per day and a taxed remainder. Cap2 takes priority over Cap1. Only the
    ''' Cap1 path applies the exclusion lists and the rest-day check. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Or evaluates every operand, so all three properties are read even when the
                    ' first is already true. Capturado with both captures at zero passes this test
                    ' but matches neither inner branch, so nothing is computed.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        Dim UMAzss As Double
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, SueldoDiario = 500 and PrimaDominical = 0.25 give
                            ' Total 250. If UMAzss is 100, the cap is 200, so Exento is 200 and
                            ' Gravado is 50.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA selects which daily base caps the exemption. IIf
                            ' evaluates both arguments and returns Object, which is converted to
                            ' Double on assignment.
                            UMAzss = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap scales with the number of days captured. A Total equal to
                            ' the cap falls into the Else branch, where the whole amount is
                            ' exempt.
                            If .Item("19").Total > UMAzss * .Item("19").Cap2 Then
                                .Item("EX19").Total = UMAzss * .Item("19").Cap2
                                .Item("19").Exento = UMAzss * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' When the cap is not exceeded, the whole Total is exempt and
                                ' Gravado ends at zero. EX19 mirrors the exempt amount.
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'Tipos de Trabajadores que no tienen prestaciones
                            Dim vTrabajador As String = ""
                            ' Wrapping the code in commas makes InStr match whole entries of the
                            ' comma-separated parameter list. For example, ",5," is not found
                            ' inside ",15,". This works only if the list itself carries commas
                            ' around its first and last entries.
                            vTrabajador = "," & mTRABAJADOR.TipoTrabajador.Trim & ","
                            ' A listed worker type clears Capturado and leaves the method at once,
                            ' so Total, Exento and EX19 keep whatever values they had.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, vTrabajador) <> 0 Then .Item("19").Capturado = False : Exit Function
                            'Departamentos que no tienen prestaciones
                            Dim vDepartamento As String = ""
                            vDepartamento = "," & mTRABAJADOR.ClaveDepartamento.Trim & ","
                            ' The same whole-entry comma match is applied to the department code
                            ' against its own exclusion list.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, vDepartamento) <> 0 Then .Item("19").Capturado = False : Exit Function
                            'Puestos que no tienen prestaciones
                            Dim vPuesto As String = ""
                            vPuesto = "," & mTRABAJADOR.ClavePuesto.Trim & ","
                            ' The same whole-entry comma match is applied to the position code.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, vPuesto) <> 0 Then .Item("19").Capturado = False : Exit Function
                            'Si su descanso es dominical en turno de dominical no aplica esta percepcion
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then .Item("19").Capturado = False : Exit Function

                            ' Same formula and exempt split as the Cap2 branch, but with Cap1 as
                            ' the day count. It is reached only after every exclusion check has
                            ' passed.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UMAzss = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > UMAzss * .Item("19").Cap1 Then
                                .Item("EX19").Total = UMAzss * .Item("19").Cap1
                                .Item("19").Exento = UMAzss * .Item("19").Cap1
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
    ''' Pays concept 20 as days times SueldoDiario, fully taxed. Days come from the first nonzero of
    ''' Cap1, Cap2 or Cap3. With no capture, the days come from DVAC's Total when it is positive.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Copies the captured days into DVAC.Cap1. p_20A_VAC_NO_DISF_ also writes
                        ' DVAC.Cap1, so whichever runs later decides its value.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        ' With no capture and DVAC.Total at zero or below, concept 20's Total is
                        ' not assigned here and keeps its prior value.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Records the days actually used in Cap1.
                            ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ later adds this Cap1 to 20A's
                            ' Cap1 as its day count.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    'sumarizadores
                    .Item("PGR1").Total += .Item("20").Total
                    ' No exemption applies to this concept, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays concept 20A in days times SueldoDiario, fully taxed. When it is captured, the captured
    ''' days are used and pushed into DVAC.Cap1. Otherwise the days are taken from DVAC.Total.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' Captured with Cap1 at zero pays nothing and also sets DVAC.Cap1 to zero.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Not captured: DVAC.Total is used as the day count, with no check that it is
                    ' positive. Example: 6 days at 400 gives 2400.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                'sumarizadores
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When concept 21 is captured, computes it as Cap1 days times SueldoDiario times f_pvaca
    ''' percent and copies the whole Total into EX21. Otherwise gPARAMS02.TipoPrimaVacacional
    ''' selects the proportional ("P"), anniversary ("A") or captured ("C") variant. Any other mode
    ''' value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    .Item("EX21").Total = .Item("21").Total
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The prima vacacional base is computed from captures or from the vacation totals, then split
    ''' into exempt and taxed parts. The exempt limit vEXTRA is 15 times GetSalarioMinimo_.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CTANUAL As CLS_CONCEPTO
                Dim vIMPTANUAL As Double

                ' Example: a minimum of 200 gives vEXTRA = 3000.
                Dim vEXTRA As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of the already computed totals of concepts 20 and
                        ' 20A, so both must run before this method. Example: totals 4000 and 1000
                        ' with Cap3 = 25 give 1250.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Not captured: applies f_pvaca as a percentage to the combined vacation pay,
                    ' and records the combined day count in Cap1.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * ((mTRABAJADOR.f_pvaca) / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With an annual collection, the limit is what remains of the yearly exemption
                ' after the EX21 amounts already accumulated. Without one, vEXTRA caps this single
                ' period.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    'calcular
                    CTANUAL = mCONCEPTOSANUALES.Item("EX21")
                    ' At the start of the year the accumulated EX21 is ignored and the full vEXTRA
                    ' is available.
                    If mPERIODO.IsAnioInicio Then
                        vIMPTANUAL = vEXTRA
                    Else
                        vIMPTANUAL = vEXTRA - CTANUAL.AcumuladoAnual
                    End If
                    ' Clamped so an exhausted yearly allowance yields zero exemption rather than a
                    ' negative one.
                    If vIMPTANUAL < 0 Then vIMPTANUAL = 0
                    ' Example: vEXTRA 3000 with 2500 accumulated leaves 500. A Total of 800 then
                    ' gives Exento 500, Gravado 300, and PGR1 grows by 300. A Total of 400 is
                    ' fully exempt.
                    If vIMPTANUAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vIMPTANUAL
                        ' Only the taxed excess goes into PGR1 in this method. When the remaining
                        ' limit equals Total exactly, this adds zero.
                        .Item("PGR1").Total += .Item("21").Total - vIMPTANUAL

                        .Item("21").Exento = vIMPTANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf .Item("21").Total > vEXTRA Then
                    .Item("EX21").Total = vEXTRA
                    .Item("PGR1").Total += .Item("21").Total - vEXTRA
                    .Item("21").Exento = vEXTRA
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' The exempt amount of this concept is added to the EXEN running sum.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the prima vacacional only in the period that contains the worker's hire anniversary,
    ''' using f_vaca days and f_pvaca percent. It then applies the same exempt-limit split as the
    ''' proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CTANUAL As CLS_CONCEPTO
                Dim vIMPTANUAL As Double
                Dim vEXTRA As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                Dim vFechaIngreso As Date
                ' A FechaIngreso equal to Date.MinValue is treated as unset, and FechaAlta is used
                ' instead.
                vFechaIngreso = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim DIAS_VAC As Integer = 0
                Dim DIAS_PRIMAVAC As Integer = 0
                DIAS_VAC = mTRABAJADOR.f_vaca
                ' f_pvaca is assigned into an Integer, so any fractional percentage is rounded
                ' before use.
                DIAS_PRIMAVAC = mTRABAJADOR.f_pvaca
                ' Pays only when the hire date is before the period start and the anniversary
                ' falls inside the period. The anniversary year is taken from the period.
                Dim vAniversario As Date = vFechaIngreso.AddYears(mPERIODO.FechaInicial.Year - vFechaIngreso.Year)
                ' A period that starts late in one year and ends early in the next would put the
                ' start-year anniversary before the period. Moving it to the end year catches it.
                ' AddYears turns 29 February into 28 February in non-leap years.
                If vAniversario < mPERIODO.FechaInicial Then vAniversario = vFechaIngreso.AddYears(mPERIODO.FechaFinal.Year - vFechaIngreso.Year)
                ' The strict hire-date comparison means a period that begins on or before the hire
                ' date pays nothing. And evaluates all three comparisons.
                If vFechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= vAniversario _
                    And mPERIODO.FechaFinal >= vAniversario Then
                    ' Example: 12 days at SueldoDiario 500 with a 25 percent rate give 1500, and
                    ' Cap1 records the 12 days.
                    .Item("21").Total = DIAS_VAC * mTRABAJADOR.SueldoDiario * (DIAS_PRIMAVAC / 100)
                    .Item("21").Cap1 = DIAS_VAC
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        'calcular
                        CTANUAL = mCONCEPTOSANUALES.Item("EX21")
                        ' Same yearly remaining-limit logic as the proportional variant: the full
                        ' vEXTRA at the start of the year, otherwise vEXTRA minus the accumulated
                        ' EX21, floored at zero.
                        If mPERIODO.IsAnioInicio Then
                            vIMPTANUAL = vEXTRA
                        Else
                            vIMPTANUAL = vEXTRA - CTANUAL.AcumuladoAnual
                        End If
                        If vIMPTANUAL < 0 Then vIMPTANUAL = 0
                        If vIMPTANUAL > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = vIMPTANUAL
                            .Item("PGR1").Total += .Item("21").Total - vIMPTANUAL
                            .Item("21").Exento = vIMPTANUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    ' No annual collection: each paying period is capped at vEXTRA alone, and only
                    ' the excess enters PGR1.
                    ElseIf .Item("21").Total > vEXTRA Then
                        .Item("EX21").Total = vEXTRA
                        .Item("PGR1").Total += .Item("21").Total - vEXTRA
                        .Item("21").Exento = vEXTRA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses captured inputs for concept 21: Cap1 days times SueldoDiario times a Cap2 percentage
    ''' when both are nonzero, otherwise Cap3 as a fixed amount. When it is not captured, Total is
    ''' left as it was, and the exempt split below still runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CTANUAL As CLS_CONCEPTO
                Dim vIMPTANUAL As Double
                Dim vEXTRA As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                If .Item("21").Capturado Then
                    ' AndAlso requires both the day count and the percentage. With only one of
                    ' them set, the code falls to Cap3, and if Cap3 is zero Total is not assigned.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                If Not mCONCEPTOSANUALES Is Nothing Then
                    'calcular
                    CTANUAL = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        vIMPTANUAL = vEXTRA
                    Else
                        vIMPTANUAL = vEXTRA - CTANUAL.AcumuladoAnual
                    End If
                    If vIMPTANUAL < 0 Then vIMPTANUAL = 0
                    ' Same split as the other variants: the whole Total is exempt when the
                    ' remaining limit exceeds it. Otherwise the limit is exempt and the excess is
                    ' taxed and added to PGR1.
                    If vIMPTANUAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vIMPTANUAL
                        .Item("PGR1").Total += .Item("21").Total - vIMPTANUAL
                        .Item("21").Exento = vIMPTANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf .Item("21").Total > vEXTRA Then
                    .Item("EX21").Total = vEXTRA
                    .Item("PGR1").Total += .Item("21").Total - vEXTRA
                    .Item("21").Exento = vEXTRA
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3 as a fixed amount, fully taxed.
    ''' With all three zero, Total keeps its prior value, and that value is still added to PGR1.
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

                'sumarizadores
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a fixed amount. Cap2 is prorated by the days in DNOM over a 30-day base, so DNOM
    ''' must be filled before this runs. Example: Cap2 = 3000 and DNOM = 15 give 1500.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If

                'sumarizadores
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed amount from the first nonzero capture, with no exemption, so Gravado equals Total.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                'sumarizadores
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed amount from the first nonzero capture. The whole amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                'sumarizadores
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "OTROS PAGOS"

    ''' <summary>
    ''' Total is reset first, so outside the period flagged IsMesFin this concept pays zero and adds
    ''' nothing to PGR1. In that period, the first nonzero capture is paid.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27").Total = 0
                If mPERIODO.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                End If


                'sumarizadores
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed amount from the first nonzero of the three captures. It is fully taxed and summed into
    ''' PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                'sumarizadores
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 29: first nonzero capture, no exemption, and added to the PGR1
    ''' running sum.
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

                'sumarizadores
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
