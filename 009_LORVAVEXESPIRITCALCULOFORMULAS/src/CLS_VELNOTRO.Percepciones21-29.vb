' Computes the vacation premium (concept "21") and the perception concepts 21A through 29 for one
' worker and period, writing into the shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Every
' method sets Total, Exento and Gravado on its own concept, and most of them also add to the
' running concepts "PGR1" (taxable perceptions) and "EXEN" (exempt amounts), so call order
' matters. p_21_PRIMA_VACACIONAL_ is the entry point for concept 21 and chooses the proportional,
' anniversary or captured variant from gPARAMS02.TipoPrimaVacacional. The exemption is capped at
' 15 daily UMA or 15 daily minimum wages, less what EX21 has already accumulated in the year. Each
' method catches its own exception and shows it in a MessageBox, so concepts already written
' before the failure stay as they are.
Imports System.Windows.Forms

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' When concept 21 is captured, the total comes from Cap1 (days × SueldoDiario × f_pvaca
    ''' percent) or Cap2 (a fixed amount) and is split against the full 15-day cap without looking
    ''' at annual accumulation. Otherwise the work goes to the variant named by TipoPrimaVacacional.
    ''' Example: Cap1 = 6, SueldoDiario = 500, f_pvaca = 25 gives 6 × 500 × 0.25 = 750.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            Dim ConceptosA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            '========================================================================================================================

            Dim miMontoUMAS As Double = CDbl(IIf(Conceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
            If Conceptos("21").Capturado Then
                ' Cap1 takes precedence over Cap2. A nonzero Cap1 is read as a count of days, not
                ' as an amount.
                If Conceptos("21").Cap1 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (Trabajador.f_pvaca / 100)
                ElseIf Conceptos("21").Cap2 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap2
                Else
                    Conceptos("21").Total = 0
                End If

                ' EX21 is cleared first so that a zero total leaves no exempt amount, while Exento
                ' and Gravado of concept 21 are only rewritten when the total is nonzero.
                Conceptos("EX21").Total = 0
                If Conceptos("21").Total <> 0 Then
                    ' Example with a cap of 1500: a total of 750 is wholly exempt (gravado 0), and
                    ' a total of 2000 gives exento 1500 and gravado 500. A total equal to the cap
                    ' takes the Else branch and gives the same result.
                    If miMontoUMAS > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = miMontoUMAS
                        Conceptos("21").Exento = miMontoUMAS
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                End If
            Else
                ' Only "P", "A" and "C" are handled. Any other value leaves concept 21 and EX21 as
                ' they were when the method was called.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, ConceptosA)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(Trabajador, Periodo, Conceptos, ConceptosA)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, Conceptos, ConceptosA)
                End If
            End If
            '-------------------------------------------------------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional premium: f_pvaca percent of whatever concepts "20" and "20A" already hold, so
    ''' those two must be computed before this call. The exempt part is then limited by what remains
    ''' of the yearly cap, and the taxable excess is added to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            Dim ConceptosA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            '========================================================================================================================
            Dim C As CLS_CONCEPTO : Dim miMontoA As Double
            '-------------------------------------------------------------------------------------------------------------------------
            Dim miMontoUMAS As Double = CDbl(IIf(Conceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            If Conceptos("21").Capturado Then
                If Conceptos("21").Cap1 <> 0 Then
                    ' Captured values are tried in order Cap1 (days), Cap2 (amount), Cap3
                    ' (percent). If all three are zero, the total is zero.
                    Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (Trabajador.f_pvaca / 100)
                ElseIf Conceptos("21").Cap2 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap2
                ElseIf Conceptos("21").Cap3 <> 0 Then
                    ' Cap3 is a percent applied to concepts 20 plus 20A. Example: 20 = 4000, 20A =
                    ' 0, Cap3 = 25 gives 1000.
                    Conceptos("21").Total = (Conceptos("20").Total + Conceptos("20A").Total) * (Conceptos("21").Cap3 / 100)
                Else
                    Conceptos("21").Total = 0
                End If
            Else
                ' Uncaptured path: with 20 + 20A = 4000 and f_pvaca = 25, Total = 1000.
                Conceptos("21").Total = (Conceptos("20").Total + Conceptos("20A").Total) * (Trabajador.f_pvaca / 100)
                ' Cap1 is overwritten with the summed Cap1 of 20 and 20A, which keeps a day count
                ' on concept 21 for later readers.
                Conceptos("21").Cap1 = Conceptos("20").Cap1 + Conceptos("20A").Cap1
            End If

            ' With annual data, the exemption left for this period is the cap minus what EX21 has
            ' accumulated so far in the year. In the first period of the year (IsAnioInicio) the
            ' full cap applies.
            If Not ConceptosA Is Nothing Then
                C = ConceptosA("EX21")
                If Periodo.IsAnioInicio Then
                    miMontoA = miMontoUMAS
                Else
                    ' Comparing the text forms treats values that print identically as equal, so
                    ' they give zero remaining instead of a tiny residue from the Double
                    ' subtraction.
                    If (miMontoUMAS.ToString = C.AcumuladoAnual.ToString) Then
                        miMontoA = 0
                    Else
                        miMontoA = miMontoUMAS - C.AcumuladoAnual
                    End If
                End If
                ' An accumulation above the cap would give a negative remainder, so it is clamped
                ' to zero. Example: cap 1500 with 1200 accumulated leaves 300.
                If miMontoA < 0 Then miMontoA = 0
                ' The comparison is strict. If the remaining exemption equals the total, the
                ' ElseIf branch runs instead and adds zero to PGR1, so the outcome is the same.
                If miMontoA > Conceptos("21").Total Then
                    Conceptos("EX21").Total = Conceptos("21").Total
                    Conceptos("21").Exento = Conceptos("21").Total
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                ElseIf miMontoA > 0 Then
                    Conceptos("EX21").Total = miMontoA
                    Conceptos("PGR1").Total += (Conceptos("21").Total - miMontoA)
                    Conceptos("21").Exento = miMontoA
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Else
                    ' No exemption left, so the whole premium is taxable.
                    Conceptos("EX21").Total = 0
                    Conceptos("21").Exento = 0
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                End If
            Else
                ' Without annual data, the full 15-day cap applies to this period alone.
                If miMontoUMAS > Conceptos("21").Total And Conceptos("21").Total >= 0 Then
                    Conceptos("EX21").Total = Conceptos("21").Total
                    Conceptos("PGR1").Total += (Conceptos("21").Total - miMontoUMAS)
                    Conceptos("21").Exento = Conceptos("21").Total
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Else
                    Conceptos("EX21").Total = miMontoUMAS
                    Conceptos("21").Exento = miMontoUMAS
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                End If
            End If
            ' EXEN is incremented on every path that gets this far, so running this method twice
            ' on one collection counts EX21 twice.
            Conceptos("EXEN").Total += Conceptos("EX21").Total
            '-------------------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: the premium is paid only when the worker's hire anniversary in the
    ''' current exercise falls inside the eligible window. Days and premium percent are looked up in
    ''' dbTIPOSINTEGRACION by worker type and seniority year. Company "003" with CategoriaFactor "S"
    ''' is sent to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            Dim ConceptosA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            '========================================================================================================================
            Dim C As CLS_CONCEPTO : Dim Row As DataRow() : Dim miAntiguedad As System.DateTime
            Dim miAntiMes As Double : Dim Anio As Integer = 0 : Dim miDias As Integer = 0 : Dim miMontoA As Double : Dim miMontoUMAS As Double : Dim mifechaIngreso As String
            Dim miInicioAniver As System.DateTime : Dim miFinAniv As System.DateTime : Dim miCalculaPrima As Boolean = False
            '-------------------------------------------------------------------------------------------------------------------------
            If Trabajador.ClaveCompania.Trim = "003" And Trabajador.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, ConceptosA)
            Else
                ' Same 15-day ceiling as the other variants.
                miMontoUMAS = CDbl(IIf(Conceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                ' Seniority is anchored on FechaIngreso, falling back to FechaAlta when
                ' FechaIngreso holds Date.MinValue.
                miAntiguedad = CType(IIf(Trabajador.FechaIngreso = Date.MinValue, Trabajador.FechaAlta, Trabajador.FechaIngreso), Date)
                ' A February 29 anchor is moved back one day when the period is not in a leap
                ' year, so that the anniversary text built next parses as a real date.
                If Periodo.IsBisiesto = False And miAntiguedad.Day.ToString = "29" And miAntiguedad.Month.ToString = "2" Then miAntiguedad = miAntiguedad.AddDays(-1)
                ' The anniversary in this exercise is built as "day/month/year" text and later
                ' parsed by CDate under the current culture. Example: anchor day 15, month 3 and
                ' Ejercicio E give "15/3/E".
                mifechaIngreso = miAntiguedad.Day.ToString + "/" + miAntiguedad.Month.ToString + "/" + Periodo.Ejercicio.ToString.Trim
                ' "PA": the window is the period itself, and the premium is always eligible there.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    miInicioAniver = Periodo.FechaInicial
                    miFinAniv = Periodo.FechaFinal
                    miCalculaPrima = True
                End If
                ' "IM" and "FM": the window is the whole MesAcumula month, from day 1 to Dias_Mes.
                ' The premium is computed only in the first period of that month (IM) or the last
                ' one (FM). Any other Frecuencia_PrimaVac leaves miCalculaPrima False, so concept
                ' 21 is not computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    miInicioAniver = CDate("1" & "/" & Periodo.MesAcumula & "/" & Periodo.Ejercicio)
                    miFinAniv = CDate(Periodo.Dias_Mes & "/" & Periodo.MesAcumula & "/" & Periodo.Ejercicio)
                    If Periodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then miCalculaPrima = True
                    If Periodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then miCalculaPrima = True
                End If
                ' The anchor must be strictly before the window start, and the anniversary must
                ' fall inside the window with both ends included. When the test fails, concept 21
                ' keeps its incoming values.
                If miCalculaPrima = True And miAntiguedad < miInicioAniver And miInicioAniver <= CDate(mifechaIngreso) And miFinAniv >= CDate(mifechaIngreso) Then
                    'Mes Aniversario
                    miAntiMes = DateDiff(DateInterval.Day, miAntiguedad, (Periodo.FechaInicial).AddMonths(-2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) / 365
                    ' Days from the anchor to two months before the period start, divided by 365
                    ' and truncated, plus one, give the seniority year used for the lookup.
                    ' Example: 1100 days gives 3.01, then 3, then 4.
                    miAntiMes = Decimal.Truncate(CDec(miAntiMes))
                    miAntiMes += 1
                    ' The filter text is built by concatenation and matches CLAVE_FACTOR and
                    ' antiguedad as strings. Only the first matching row is used: dias_vacaciones
                    ' goes into Anio and porcentaje_prima into miDias.
                    Row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & miAntiMes & "'")
                    ' With no matching row, both stay zero and the premium total becomes zero.
                    If Row.Length > 0 Then
                        Anio = CInt(Row(0)("dias_vacaciones"))
                        miDias = CInt(Row(0)("porcentaje_prima"))
                    End If
                    ' Example: 12 days, SueldoDiario 500 and 25 percent give 12 × 500 × 0.25 =
                    ' 1500. Cap1 keeps the day count.
                    Conceptos("21").Total = Anio * Trabajador.SueldoDiario * (miDias / 100)
                    Conceptos("21").Cap1 = Anio
                    ' Same remaining-cap split as the proportional variant, except that no branch
                    ' here adds the taxable part to PGR1.
                    If Not ConceptosA Is Nothing Then
                        C = ConceptosA("EX21")
                        If Periodo.IsAnioInicio Then
                            miMontoA = miMontoUMAS
                        Else
                            ' Trimmed text comparison. Printed-equal values mean the yearly cap is
                            ' used up.
                            If (miMontoUMAS.ToString.Trim = C.AcumuladoAnual.ToString.Trim) Then
                                miMontoA = 0
                            Else
                                miMontoA = miMontoUMAS - C.AcumuladoAnual
                            End If

                        End If
                        If miMontoA < 0 Then miMontoA = 0
                        If miMontoA > Conceptos("21").Total Then
                            Conceptos("EX21").Total = Conceptos("21").Total
                            Conceptos("21").Exento = Conceptos("21").Total
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        ElseIf miMontoA > 0 Then
                            Conceptos("EX21").Total = miMontoA
                            Conceptos("21").Exento = miMontoA
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        ElseIf miMontoA = 0 Then
                            Conceptos("EX21").Total = 0
                            Conceptos("21").Exento = 0
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        End If
                    Else
                        If miMontoUMAS > Conceptos("21").Total And Conceptos("21").Total >= 0 Then
                            Conceptos("EX21").Total = Conceptos("21").Total
                            Conceptos("21").Exento = Conceptos("21").Total
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        Else
                            Conceptos("EX21").Total = miMontoUMAS
                            Conceptos("21").Exento = miMontoUMAS
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        End If
                    End If
                End If
                ' This line runs whether or not an anniversary fell in the window. In the
                ' no-anniversary case it adds whatever EX21 held on entry.
                Conceptos("EXEN").Total += Conceptos("EX21").Total
            End If
            '-------------------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: concept 21 is recomputed only when it is captured or Cap3 is nonzero.
    ''' Otherwise the Total already on the concept is split against the remaining yearly cap, and
    ''' the taxable part goes to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            Dim ConceptosA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            '========================================================================================================================
            Dim C As CLS_CONCEPTO : Dim miMontoA As Double
            '-------------------------------------------------------------------------------------------------------------------------
            Dim miMontoUMAS As Double = CDbl(IIf(Conceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            If Conceptos("21").Capturado = True Or Conceptos("21").Cap3 <> 0 Then
                ' Cap1 is days at f_pvaca percent, and that percent is copied into Cap2 as a
                ' record. Without Cap1, Cap3 is taken as the amount, so a captured concept with
                ' Cap1 and Cap3 both zero gets a total of zero.
                If Conceptos("21").Cap1 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (Trabajador.f_pvaca / 100)
                    Conceptos("21").Cap2 = Trabajador.f_pvaca
                Else
                    Conceptos("21").Total = Conceptos("21").Cap3
                End If
            End If

            If Not ConceptosA Is Nothing Then
                C = ConceptosA("EX21")
                If Periodo.IsAnioInicio Then
                    miMontoA = miMontoUMAS
                Else
                    ' Unlike the other variants, there is no text comparison here: the remaining
                    ' exemption is a plain subtraction, clamped at zero below.
                    miMontoA = miMontoUMAS - C.AcumuladoAnual
                End If
                If miMontoA < 0 Then miMontoA = 0
                If miMontoA > Conceptos("21").Total Then
                    Conceptos("EX21").Total = Conceptos("21").Total
                    Conceptos("21").Exento = Conceptos("21").Total
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Else
                    ' This branch also covers a remaining exemption of zero, in which case the
                    ' whole total goes to PGR1. Example: 300 remaining and a total of 750 give
                    ' exento 300, and PGR1 grows by 450.
                    Conceptos("EX21").Total = miMontoA
                    Conceptos("PGR1").Total += (Conceptos("21").Total - miMontoA)
                    Conceptos("21").Exento = miMontoA
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                End If
            Else
                If miMontoUMAS > Conceptos("21").Total And Conceptos("21").Total >= 0 Then
                    Conceptos("EX21").Total = Conceptos("21").Total
                    Conceptos("PGR1").Total += (Conceptos("21").Total - miMontoUMAS)
                    Conceptos("21").Exento = Conceptos("21").Total
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Else
                    Conceptos("EX21").Total = miMontoUMAS
                    Conceptos("21").Exento = miMontoUMAS
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                End If
            End If
            ' EX21 is added to the running exempt total EXEN.
            Conceptos("EXEN").Total += Conceptos("EX21").Total
            '-------------------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

#Region "Conceptos de la 21A a la 29"
    ''' <summary>
    ''' A captured Cap1 replaces the total. If the concept is not captured, whatever Total it
    ''' already held is kept. The amount is wholly taxable and is added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            '========================================================================================================================
            If Conceptos("21A").Capturado Then Conceptos("21A").Total = Conceptos("21A").Cap1
            Conceptos("PGR1").Total += Conceptos("21A").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("21A").Exento = 0
            Conceptos("21A").Gravado = Conceptos("21A").Total - Conceptos("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is the first nonzero of Cap1, Cap2 and Cap3, whether or not Capturado is set. When
    ''' all three are zero, the incoming Total is kept. The amount is wholly taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            '========================================================================================================================
            If Conceptos("22").Cap1 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap1
            ElseIf Conceptos("22").Cap2 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap2
            ElseIf Conceptos("22").Cap3 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap3
            End If
            Conceptos("PGR1").Total += Conceptos("22").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("22").Exento = 0
            Conceptos("22").Gravado = Conceptos("22").Total - Conceptos("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 21A: a captured Cap1 becomes the total, and otherwise the existing Total
    ''' stands. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            '========================================================================================================================
            If Conceptos("23").Capturado Then Conceptos("23").Total = Conceptos("23").Cap1
            Conceptos("PGR1").Total += Conceptos("23").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("23").Exento = 0
            Conceptos("23").Gravado = Conceptos("23").Total - Conceptos("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 as concept 22, not gated on Capturado. It
    ''' is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            '========================================================================================================================
            If Conceptos("24").Cap1 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap1
            ElseIf Conceptos("24").Cap2 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap2
            ElseIf Conceptos("24").Cap3 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap3
            End If
            Conceptos("PGR1").Total += Conceptos("24").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("24").Exento = 0
            Conceptos("24").Gravado = Conceptos("24").Total - Conceptos("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as concepts 22 and 24. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR : Dim Periodo As CLS_PERIODO = mPERIODO
            '========================================================================================================================
            If Conceptos("25").Cap1 <> 0 Then
                Conceptos("25").Total = Conceptos("25").Cap1
            ElseIf Conceptos("25").Cap2 <> 0 Then
                Conceptos("25").Total = Conceptos("25").Cap2
            ElseIf Conceptos("25").Cap3 <> 0 Then
                Conceptos("25").Total = Conceptos("25").Cap3
            End If
            Conceptos("PGR1").Total += Conceptos("25").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("25").Exento = 0
            Conceptos("25").Gravado = Conceptos("25").Total - Conceptos("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured monthly amount is prorated by the days paid in the period. The day concepts read
    ''' here must already be filled. When the concept is not captured, the existing Total is passed
    ''' on to PGR1 unchanged.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Periodo As CLS_PERIODO = mPERIODO : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            '-------------------------------------------------------------------------------------------------------------------------
            Dim diasmes As Integer = System.DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            ' Days paid = DVIG + DVAC + SEPD + DPEND, minus DIASF, DIASP and DIASS. diasmes is the
            ' calendar length of the month holding the period's FechaInicial.
            Dim diasaPagar As Double = CDbl(Conceptos("DVIG").Total) + CDbl(Conceptos("DVAC").Total) + CDbl(Conceptos("SEPD").Total) + CDbl(Conceptos("DPEND").Total)

            diasaPagar -= (CDbl(Conceptos("DIASF").Total) + CDbl(Conceptos("DIASP").Total) + CDbl(Conceptos("DIASS").Total))
            '-------------------------------------------------------------------------------------------------------------------------
            If Conceptos("27").Capturado Then
                ' The divisor depends on the worker: company "008" uses 30, CategoriaFactor "C"
                ' uses 15, and everyone else uses the calendar days of the month. Example: Cap1
                ' 3000 and 15 days paid give 1500 with 30, or about 1451.61 in a 31-day month.
                If Trabajador.ClaveCompania.Trim = "008" Then
                    Conceptos("27").Total = Conceptos("27").Cap1 / 30 * diasaPagar
                ElseIf Trabajador.CategoriaFactor.Trim = "C" Then
                    Conceptos("27").Total = Conceptos("27").Cap1 / 15 * diasaPagar
                Else
                    Conceptos("27").Total = Conceptos("27").Cap1 / diasmes * diasaPagar
                End If
            End If
            Conceptos("PGR1").Total += Conceptos("27").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("27").Exento = 0
            Conceptos("27").Gravado = Conceptos("27").Total - Conceptos("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes the total, and otherwise the existing Total stands. It is fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Periodo As CLS_PERIODO = mPERIODO : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            '========================================================================================================================
            If Conceptos("27B").Capturado Then Conceptos("27B").Total = Conceptos("27B").Cap1
            Conceptos("PGR1").Total += Conceptos("27B").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("27B").Exento = 0
            Conceptos("27B").Gravado = Conceptos("27B").Total - Conceptos("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Total is zeroed first, so an uncaptured concept contributes nothing, unlike 21A, 23 and 27B,
    ''' which keep their incoming Total. A captured Cap1 is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Periodo As CLS_PERIODO = mPERIODO : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            '========================================================================================================================
            Conceptos("27D").Total = 0
            If Conceptos("27D").Capturado Then Conceptos("27D").Total = Conceptos("27D").Cap1
            Conceptos("PGR1").Total += Conceptos("27D").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("27D").Exento = 0
            Conceptos("27D").Gravado = Conceptos("27D").Total - Conceptos("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Same zero-then-capture pattern as 27D: nothing is paid unless captured, and the captured
    ''' amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Periodo As CLS_PERIODO = mPERIODO : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            '========================================================================================================================
            Conceptos("27E").Total = 0
            If Conceptos("27E").Capturado Then Conceptos("27E").Total = Conceptos("27E").Cap1
            Conceptos("PGR1").Total += Conceptos("27E").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("27E").Exento = 0
            Conceptos("27E").Gravado = Conceptos("27E").Total - Conceptos("27E").Exento
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Same zero-then-capture pattern: nothing is paid unless captured, and the captured amount is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Periodo As CLS_PERIODO = mPERIODO : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            '========================================================================================================================
            Conceptos("28").Total = 0
            If Conceptos("28").Capturado Then Conceptos("28").Total = Conceptos("28").Cap1
            Conceptos("PGR1").Total += Conceptos("28").Total
            '-------------------------------------------------------------------------------------------------------------------------
            Conceptos("28").Exento = 0
            Conceptos("28").Gravado = Conceptos("28").Total - Conceptos("28").Exento
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Zeroed, then set from Cap1 when captured, and fully taxable. Unlike the other concepts in
    ''' this region, its total is not added to PGR1 here.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '========================================================================================================================
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Periodo As CLS_PERIODO = mPERIODO : Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            '========================================================================================================================
            Conceptos("29").Total = 0
            If Conceptos("29").Capturado Then Conceptos("29").Total = Conceptos("29").Cap1
            Conceptos("29").Exento = 0
            Conceptos("29").Gravado = Conceptos("29").Total - Conceptos("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)

        End Try
    End Function


#End Region


End Class
