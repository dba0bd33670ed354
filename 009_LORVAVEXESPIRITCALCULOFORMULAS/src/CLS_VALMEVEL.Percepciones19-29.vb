' Payroll perception formulas that fill the concept collection passed in, keyed by strings such as
' "19", "20", "21", "EX21", "PGR1" and "EXEN", for one worker and one period, writing Total,
' Exento and Gravado on each concept instead of returning a value. Later concepts read what
' earlier ones wrote: "21" proportional uses the "20" and "20A" totals, and "20"/"20A" read or
' write "DVAC", so "20" and "20A" must run before "21". Several methods add to the running "PGR1"
' and "EXEN" totals with +=, so each must run once per calculation or those totals are doubled.
' p_21_PRIMA_VACACIONAL_ picks one of three prima vacacional variants from
' gPARAMS02.TipoPrimaVacacional. In every method an exception is caught and shown in a MessageBox,
' leaving whatever was already written in place.
Imports System.Windows.Forms

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Concept "19": Total is days times SueldoDiario times gPARAMS02.PrimaDominical, with an
    ''' exempt part capped at a daily limit per day and copied to "EX19"; "PGR1" is not touched
    ''' here.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when either day count is nonzero or the concept was captured; if
                    ' Capturado is set but Cap1 and Cap2 are both zero, neither branch below runs
                    ' and nothing is written.
                    If ((.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0) Or .Item("19").Capturado) Then
                        Dim LimiteExento As Double

                        ' Cap2 is checked first and skips the exclusion checks of the Cap1 branch,
                        ' so a nonzero Cap2 always produces a total.
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, SueldoDiario = 300, PrimaDominical = 0.25 gives
                            ' Total = 150.
                            .Item("19").Total = CDbl(.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                            '----------------------------------------------------------------------------------

                            LimiteExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The limit is LimiteExento per day: with LimiteExento = 100 and Cap2
                            ' = 2 the cap is 200, so a Total of 150 is fully exempt, while a Total
                            ' of 500 splits into Exento 200 and Gravado 300.
                            If .Item("19").Total > (LimiteExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = (LimiteExento * .Item("19").Cap2)
                                .Item("19").Exento = (LimiteExento * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = CDbl(.Item("19").Total)
                                .Item("19").Exento = CDbl(.Item("19").Total)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                            '----------------------------------------------------------------------------------

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' Each list is searched for the key wrapped in commas, so an entry
                            ' matches only if the list string has a comma on both sides of it,
                            ' first and last entries included; InStr returns a position, which is
                            ' true when nonzero.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                            ' A match clears Capturado and leaves the function before Total,
                            ' Exento or Gravado are written for this call.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                            ' Same formula as the Cap2 branch, using Cap1 as the day count.
                            .Item("19").Total = CDbl(.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                            '----------------------------------------------------------------------------------

                            LimiteExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Same cap as above: LimiteExento times the Cap1 days.
                            If .Item("19").Total > (LimiteExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (LimiteExento * .Item("19").Cap1)
                                .Item("19").Exento = (LimiteExento * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = CDbl(.Item("19").Total)
                                .Item("19").Exento = CDbl(.Item("19").Total)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                            '----------------------------------------------------------------------------------

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            ' Errors are only shown; values set before the failure stay in the collection.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept "20": days times SueldoDiario, fully taxable, and also added to "PGR1".
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Priority is Cap1, then Cap2, then Cap3, then the "DVAC" total; the first
                    ' nonzero source wins.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                        ' Only the Cap1 path copies the day count into "DVAC".Cap1;
                        ' p_20A_VAC_NO_DISF_ also writes that field, so whichever runs last
                        ' decides its value.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' Fallback: with no captured days, the "DVAC" total is paid and stored in
                    ' Cap1, which the proportional prima vacacional later adds up as days.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total 'Accumulated Vacation days 
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    ' If no branch above applied, Total keeps whatever value it already held and
                    ' that value is still added here.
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
    ''' Concept "20A": same day-times-SueldoDiario payment as "20", but chosen by the Capturado flag
    ''' rather than by which Cap field is nonzero.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is the only day source; Cap2 and Cap3 are ignored.
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                        'accumulated vacation NO DISFRUTADAS 
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' Captured with zero days pays nothing and sets "DVAC".Cap1 to zero,
                        ' overwriting any value set by p_20_VACACIONES_.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If

                Else
                    'accumulated vacation days 
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    ' Not captured: the "DVAC" total is paid as days and recorded in Cap1 for the
                    ' later "21" calculation.
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                ' Fully taxable; the whole Total goes to "PGR1" and Gravado.
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try


    End Function

    'Prima Vacacional
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' When "21" is captured, Total is Cap1 days times SueldoDiario times f_pvaca percent, with
        ' no exempt split and no "PGR1" or "EXEN" update; otherwise one of the three variants
        ' below does both the total and the split.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("21").Capturado Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else

                            ' Any TipoPrimaVacacional other than "P", "A" or "C" computes nothing.
                            ' Called from here, the variants always see Capturado as False, so the
                            ' captured variant goes straight to its exempt split with the existing
                            ' Total.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                'Proporcional al tiempo laborado
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                'En el aniversario de ingreso
                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                'Capturada por el usuario
                                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If

                        End If

                    End With

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function


    '---------------------------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional variant: the premium is a percentage of the vacation amounts already
        ' computed for "20" and "20A" in this period, then split into exempt and taxable.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim c21 As CLS_CONCEPTO
                        ' IMS15d is fifteen times the value from MOD_FUNCIONES.GetSalarioMinimo_
                        ' and is the exempt ceiling used below.
                        Dim IMS15d As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                        '--------------------------------------------------------------------------------------------

                        If .Item("21").Capturado Then
                            ' Captured sources in priority order: Cap1 as days at f_pvaca percent,
                            ' Cap2 as a fixed amount, Cap3 as a percent of the "20" plus "20A"
                            ' totals, else zero.
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2

                            ElseIf .Item("21").Cap3 <> 0 Then
                                ' Example: "20" Total 3000, "20A" Total 0, Cap3 = 25 gives 750.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            ' Depends on p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ having run; with
                            ' f_pvaca = 25 and vacation totals of 3000 this gives 750.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)

                            ' Cap1 stores the combined day count, which is why both vacation
                            ' methods put days into their Cap1.
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If

                        ' With an annual collection, the ceiling is shared across the year: the
                        ' "EX21" amount already accumulated is subtracted, except in the period
                        ' flagged as the start of the year, which uses the full ceiling.
                        If Not (mCONCEPTOSANUALES Is Nothing) Then

                            c21 = mCONCEPTOSANUALES.Item("EX21")
                            Dim LimTemp1 As Double

                            ' Example: IMS15d = 3000 and an accumulated "EX21" of 2500 leave a
                            ' limit of 500.
                            If mPERIODO.IsAnioInicio Then
                                LimTemp1 = IMS15d
                            Else
                                LimTemp1 = (IMS15d - c21.AcumuladoAnual)
                            End If

                            ' Clamped so an accumulated amount above the ceiling leaves a limit of
                            ' zero, never a negative exemption.
                            If LimTemp1 < 0 Then LimTemp1 = 0
                            ' With limit 500 and Total 750 the else branch runs: Exento 500,
                            ' Gravado 250, and 250 added to "PGR1". A Total equal to the limit
                            ' also goes there, adding zero.
                            If LimTemp1 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' Only the part above the limit reaches "PGR1", unlike the fully
                                ' taxable concepts, which add their whole Total.
                                .Item("EX21").Total = LimTemp1
                                .Item("PGR1").Total += (.Item("21").Total - LimTemp1)
                                .Item("21").Exento = LimTemp1
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else

                            ' Without an annual collection, only the per-period ceiling applies; a
                            ' zero or negative Total takes the else branch and is recorded as
                            ' exempt as is.
                            If .Item("21").Total > IMS15d And .Item("21").Total > 0 Then
                                .Item("EX21").Total = IMS15d
                                .Item("PGR1").Total += (.Item("21").Total - IMS15d)
                                .Item("21").Exento = (IMS15d)
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If
                        ' Runs after either branch, so "EXEN" always receives the "EX21" total
                        ' written above.
                        .Item("EXEN").Total += .Item("EX21").Total
                        '--------------------------------------------------------------------------------------------


                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary variant: the premium is paid only in the period that contains the yearly
        ' anniversary of the hire date, using the worker's own f_vaca days and f_pvaca percent.
        Dim i_vacaciones As Integer = 0
        Dim i_porcentajes As Integer = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim c21 As CLS_CONCEPTO
                        Dim IMS15d As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                        ' A hire date equal to DateTime.MinValue counts as unset, and FechaAlta is
                        ' used instead.
                        Dim fechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = DateTime.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        i_vacaciones = mTRABAJADOR.f_vaca
                        i_porcentajes = mTRABAJADOR.f_pvaca
                        '--------------------------------------------------------------------------------------------

                        ' The anniversary takes the period's year and must fall inside the period.
                        Dim vAniversario As Date = fechaIngreso.AddYears(mPERIODO.FechaInicial.Year - fechaIngreso.Year)
                        ' For a period spanning two years, the anniversary in the start year can
                        ' fall before the period starts, so the end year is tried instead.
                        If vAniversario < mPERIODO.FechaInicial Then vAniversario = fechaIngreso.AddYears(mPERIODO.FechaFinal.Year - fechaIngreso.Year)
                        ' Requires a hire date before the period start; a worker hired inside this
                        ' period gets nothing yet.
                        If fechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= vAniversario And mPERIODO.FechaFinal >= vAniversario Then

                            ' Example: f_vaca = 12, SueldoDiario = 400, f_pvaca = 25 gives 12 *
                            ' 400 * 0.25 = 1200.
                            .Item("21").Total = i_vacaciones * mTRABAJADOR.SueldoDiario * (i_porcentajes / 100)
                            .Item("21").Cap1 = i_vacaciones

                            If Not (mCONCEPTOSANUALES Is Nothing) Then

                                c21 = mCONCEPTOSANUALES.Item("EX21")
                                Dim LimTemp1 As Double

                                If mPERIODO.IsAnioInicio Then
                                    LimTemp1 = IMS15d
                                Else

                                    LimTemp1 = (IMS15d - c21.AcumuladoAnual)
                                End If

                                If LimTemp1 < 0 Then LimTemp1 = 0
                                If LimTemp1 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = LimTemp1
                                    .Item("PGR1").Total += (.Item("21").Total - LimTemp1)
                                    .Item("21").Exento = LimTemp1
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else

                                ' Same per-period split as the proportional variant when no annual
                                ' collection is given.
                                If .Item("21").Total > IMS15d And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = IMS15d
                                    .Item("PGR1").Total += (.Item("21").Total - IMS15d)
                                    .Item("21").Exento = (IMS15d)
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        End If

                        ' This runs even when the anniversary is not in the period; "21" is then
                        ' not recalculated and "EXEN" receives whatever "EX21" already holds.
                        .Item("EXEN").Total += .Item("EX21").Total


                        '--------------------------------------------------------------------------------------------


                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured variant: Total comes from user input, either days with a percentage or a fixed
    ''' amount, then receives the same exempt split as the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim c21 As CLS_CONCEPTO
                        Dim IMS15d As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                        '--------------------------------------------------------------------------------------------

                        If .Item("21").Capturado Then
                            ' Both Cap1 (days) and Cap2 (percent) must be nonzero; for example 10
                            ' days, SueldoDiario 500 and Cap2 = 25 gives 1250.
                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)

                            ' Cap3 is a fixed amount; if no source applies, Total keeps its
                            ' previous value.
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            End If

                        End If


                        ' Identical ceiling logic to the proportional variant, using IMS15d minus
                        ' the year's accumulated "EX21".
                        If Not (mCONCEPTOSANUALES Is Nothing) Then

                            c21 = mCONCEPTOSANUALES.Item("EX21")
                            Dim LimTemp1 As Double

                            If mPERIODO.IsAnioInicio Then
                                LimTemp1 = IMS15d
                            Else
                                LimTemp1 = (IMS15d - c21.AcumuladoAnual)
                            End If

                            If LimTemp1 < 0 Then LimTemp1 = 0
                            If LimTemp1 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = LimTemp1
                                .Item("PGR1").Total += (.Item("21").Total - LimTemp1)
                                .Item("21").Exento = LimTemp1
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else

                            If .Item("21").Total > IMS15d And .Item("21").Total > 0 Then
                                .Item("EX21").Total = IMS15d
                                .Item("PGR1").Total += (.Item("21").Total - IMS15d)
                                .Item("21").Exento = (IMS15d)
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If
                        .Item("EXEN").Total += .Item("EX21").Total
                        '--------------------------------------------------------------------------------------------


                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Fixed amount from the first nonzero of Cap1, Cap2, Cap3; if none is nonzero, the
                ' prior Total is kept and still added to "PGR1".
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' Fully taxable: Exento is forced to zero, so Gravado equals Total.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try


    End Function

    Public Function p_23_COMPENSACION_F_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' Cap2 is a 30-day amount prorated by the "DNOM" total, for example 6000 / 30
                    ' * 15 = 3000, so "DNOM" must already be set for this period.
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function
    'NOM16 Supuesto Fondo Fijo
    Public Function p_24_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Same first-nonzero rule as the other fixed-amount concepts, fully taxable and
                ' added to "PGR1".
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes Total; Exento is zero and the whole amount goes to
    ''' "PGR1".
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Reset first so that in periods that do not end a month, Total is zero and
                    ' nothing is added to "PGR1".
                    .Item("27").Total = 0
                    ' Paid only in the period flagged as the month's last, using the first nonzero
                    ' captured amount.
                    If mPERIODO.IsMesFin Then

                        If .Item("27").Cap1 <> 0 Then
                            .Item("27").Total = .Item("27").Cap1
                        ElseIf .Item("27").Cap2 <> 0 Then
                            .Item("27").Total = .Item("27").Cap2
                        ElseIf .Item("27").Cap3 <> 0 Then
                            .Item("27").Total = .Item("27").Cap3
                        End If

                    End If
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed amount from the first nonzero of Cap1, Cap2, Cap3, fully taxable and accumulated into
    ''' "PGR1".
    ''' </summary>
    Public Function p_28_INTERESES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same fixed-amount rule for concept "29": first nonzero capture, zero exempt, whole Total
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

End Class
