' Computes a group of payroll concepts for one worker and period, each kept in the shared concept
' collection under a string key, by setting its Total and splitting it into Exento and Gravado.
' Most routines add their Total into the running PGR1 concept, and the three variant routines for
' 21 add EX21 into EXEN, so the collection carries state between calls and call order matters.
' p_20A marks concept 21 as captured, and the proportional routine for 21 reads the totals of 20
' and 20A, so both should run before it. p_21_PRIMA_VACACIONAL_ hands work to the proportional,
' anniversary or captured variant by company and a global parameter. Every routine catches its own
' exceptions and shows a message box, which leaves any earlier updates in place.
Imports System.Windows.Forms
Imports ESPIRIT
Imports MINETRA
Partial Public Class CLS_CRYSTAL_CUN_034 : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 20 from captured input or, failing that, from the days already in DVAC. For
    ''' example, Cap1 = 3 with SueldoDiario 500 gives Total 1500, and all of it is Gravado because
    ''' Exento is forced to 0.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        ' A non-zero Cap1 is read as a day count and takes priority over Cap2,
                        ' which is used as a ready amount.
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days back into DVAC so later routines that read
                            ' DVAC see the same count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without capture, DVAC's Total supplies the days. If that Total is zero
                        ' or negative, concept 20 keeps whatever Total it already had.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' Runs in every branch, so a Total that was left unchanged is still added to
                    ' PGR1.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a daily fraction of yearly vacation days from the integration table and applies it
    ''' to the days paid in the period. dias_Mes is the length of the month of FechaInicial.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim conceptos = mCONCEPTOS
            Dim t = mTRABAJADOR
            Dim p = mPERIODO
            Dim dias_Mes As Integer = Date.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))

            Dim drTiposIntegracion() As DataRow
            Dim dt_Pvaca As Double, ant As Integer
            Dim ajuste As Integer = 0

            ' One extra day is paid only when all five conditions hold: a 31-day month, a period
            ' category starting with Q, a period that closes the month, a worker type starting
            ' with C, and PagoConfianza set.
            If dias_Mes = 31 And Mid$(p.Categoria, 1, 1) = "Q" And p.IsMesFin And Mid$(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                ajuste = 1
            End If
            ' The completed years plus one, so the first year is 1. For example, a hire in
            ' December and a period ending the next January give 1.
            ant = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Filters the table by the trimmed worker type and that seniority value, and only the
            ' first matching row is used.
            drTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")

            ' With no matching row the fraction stays 0, so both the Total of 20A and the Cap1 of
            ' 21 become 0.
            dt_Pvaca = 0

            If drTiposIntegracion.Length > 0 Then
                Dim d_vaca As Integer = drTiposIntegracion(0)("dias_vacaciones")
                Dim p_vaca As Double = drTiposIntegracion(0)("porcentaje_prima")
                ' Spreads the vacation days over a year. For example, 12 days gives 12 / 365 ≈
                ' 0.032877.
                dt_Pvaca = d_vaca / 365
            End If

            ' Marking 21 as captured makes p_21_PRIMA_VACACIONAL_ take its captured branch later.
            ' There this fraction is used as Cap1 and multiplied by SueldoDiario and the f_pvaca
            ' percent.
            conceptos("21").Cap1 = dt_Pvaca
            conceptos("21").Capturado = True

            conceptos("20A").Cap1 = dt_Pvaca
            ' Multiplies the fraction by the paid days and the daily wage, e.g. 0.032877 × (DNOM
            ' 15 + DPEND 0 + ajuste 1) × 400 ≈ 210.41. The result is fully Gravado and is not
            ' added to PGR1 here.
            conceptos("20A").Total = dt_Pvaca * (conceptos("DNOM").Total + conceptos("DPEND").Total + ajuste) * t.SueldoDiario

            conceptos("20A").Exento = 0
            conceptos("20A").Gravado = conceptos("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for concept 21. A captured value is priced and split here directly. Otherwise
    ''' the work goes to one variant routine chosen by company and TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos = mCONCEPTOS
            Dim t = mTRABAJADOR
            Dim p = mPERIODO
            Dim a_exe = mCONCEPTOSANUALES

            Dim prima_exe1 As Double
            ' The exempt ceiling is 15 days of either UMA_Diario or SalarioMinimoDf, depending on
            ' the Exento_UMA flag. For example, UMA_Diario 100 gives 1500.
            prima_exe1 = IIf(conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            With mTRABAJADOR
                With conceptos
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            ' Cap1 is a day count priced at the daily wage and the worker's
                            ' f_pvaca percent: 6 × 500 × 25 / 100 = 750.
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else
                            If .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                ' When Cap1 and Cap2 are both zero the concept is cleared, so the
                                ' split below is skipped.
                                .Item("21").Total = 0
                            End If
                        End If

                        ' EX21 is reset first, so a zero Total leaves it at 0. Unlike the variant
                        ' routines, this captured branch does not add EX21 to EXEN.
                        .Item("EX21").Total = 0
                        If .Item("21").Total <> 0 Then
                            ' A Total under the ceiling is fully exempt. With ceiling 1500 and
                            ' Total 750, Exento is 750 and Gravado 0; with Total 2000, Exento is
                            ' 1500 and Gravado 500.
                            If prima_exe1 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - prima_exe1)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = prima_exe1
                                .Item("21").Exento = prima_exe1
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                    Else


                        ' Company 003 with category C always uses the anniversary routine,
                        ' whatever TipoPrimaVacacional says. Other 003 workers get no computation
                        ' in this branch.
                        If t.ClaveCompania.Trim = "003" And t.CategoriaFactor.Trim = "C" Then
                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(t, p, conceptos, a_exe)
                        End If

                        ' Other companies pick the variant from TipoPrimaVacacional, and any value
                        ' other than P, A or C leaves concept 21 untouched.
                        If t.ClaveCompania.Trim() <> "003" Then

                            If gPARAMS02.TipoPrimaVacacional = "P" Then


                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(t, p, conceptos, a_exe)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(t, p, conceptos, a_exe)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(t, p, conceptos, a_exe)

                            End If

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 21 as a percentage of the amounts already in 20 and 20A. It then sets the
    ''' exempt part against the yearly ceiling less what the annual collection has already exempted.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos = mCONCEPTOS
            Dim t = mTRABAJADOR
            Dim p = mPERIODO
            Dim a_exe = mCONCEPTOSANUALES

            Dim prima_exe1 As Double = IIf(conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            Dim welem As CLS_CONCEPTO
            Dim dprvac As Double


            With mTRABAJADOR
                With conceptos
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else
                            If .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                ' Cap3 is a percent applied to 20 plus 20A. For example, Cap3 25
                                ' on 1710.41 gives 427.60.
                                If .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' When not captured, the worker's f_pvaca percent is applied the same way,
                        ' and Cap1 records the combined Cap1 values of 20 and 20A.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If

                    ' When annual totals are available, the ceiling is reduced by the EX21
                    ' exemption already accumulated this year. In the first period of the year the
                    ' full ceiling applies.
                    If Not a_exe Is Nothing Then
                        welem = a_exe.Item("EX21")
                        If p.IsAnioInicio Then
                            dprvac = prima_exe1
                        Else
                            ' The two values are compared as text, so only a match in their
                            ' printed form gives 0 here. Otherwise the numeric difference is used.
                            If prima_exe1.ToString() = welem.AcumuladoAnual.ToString() Then
                                dprvac = 0
                            Else
                                ' For example, a ceiling of 1500 less 1200 accumulated leaves 300,
                                ' so with Total 427.60, Exento is 300 and Gravado 127.60.
                                dprvac = prima_exe1 - welem.AcumuladoAnual
                            End If
                        End If

                        ' If the accumulated amount is above the ceiling, the balance would be
                        ' negative. It is clamped to 0, so the whole Total becomes Gravado.
                        If dprvac < 0 Then
                            dprvac = 0
                        End If
                        If dprvac > conceptos("21").Total Then
                            conceptos("EX21").Total = conceptos("21").Total
                            conceptos("21").Exento = conceptos("21").Total
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        Else
                            If dprvac > 0 Then
                                conceptos("EX21").Total = dprvac
                                conceptos("21").Exento = dprvac
                                conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                            Else
                                conceptos("EX21").Total = 0
                                conceptos("21").Exento = 0
                                conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual totals, the full ceiling is compared with this period's
                        ' Total alone.
                        If prima_exe1 > (conceptos("21").Total) Then
                            conceptos("EX21").Total = conceptos("21").Total
                            conceptos("PGR1").Total += (conceptos("21").Total - prima_exe1)
                            conceptos("21").Exento = conceptos("21").Total
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        Else
                            conceptos("EX21").Total = prima_exe1
                            conceptos("21").Exento = prima_exe1
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        End If
                    End If

                End With
            End With

            ' Runs on every path, including when EX21 was set to 0.
            conceptos("EXEN").Total += conceptos("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays concept 21 only in the window that contains the worker's anniversary in the period's
    ''' year. Outside that window concept 21 is left unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, t As CLS_TRABAJADORc = mTRABAJADOR,
                p As CLS_PERIODO = mPERIODO, a_exe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES,
                welem As CLS_CONCEPTO, prima_exe1 As Double
            Dim fecha_aniv As String, pivail As Integer = 0,
                m_p As Integer, anio_ing_p As Double, fing_valor As Date
            Dim f_inicial As Date, f_final As Date, ini_period As Boolean = False




            ' Company 003 with category S is handled by the proportional routine instead. This
            ' comparison does not trim CategoriaFactor.
            If t.ClaveCompania.Trim = "003" And t.CategoriaFactor = "S" Then
                Call Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(t, p, conceptos, a_exe)
                Exit Function

            End If
            prima_exe1 = IIf(conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' A FechaIngreso equal to the default Date falls back to FechaAlta.
            fing_valor = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
            ' A 29 February hire date moves to the 28th when the period's year is not a leap year,
            ' so the anniversary string below forms a valid date.
            If Not p.IsBisiesto And fing_valor.Day.ToString = "29" And fing_valor.Month.ToString = "2" Then
                fing_valor = fing_valor.AddDays(-1)
            End If


            ' The anniversary is built as day/month/Ejercicio text and later converted with CType,
            ' which reads it in the current culture's date order.
            fecha_aniv = fing_valor.Day.ToString + "/" + fing_valor.Month.ToString + "/" + p.Ejercicio.ToString.Trim
            ' PA uses the period's own dates as the window and always allows payment.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                f_inicial = p.FechaInicial
                f_final = p.FechaFinal
                ini_period = True


            End If

            'Mes Inicio (IM) o Fin (FM) 

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                ' IM and FM use the whole accumulation month as the window. Payment is allowed
                ' only in the period that starts (IM) or ends (FM) that month.
                f_inicial = "1/" & p.MesAcumula & "/" & p.Ejercicio
                f_final = p.Dias_Mes & "/" & p.MesAcumula & "/" & p.Ejercicio

                If p.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    ini_period = True

                End If
                If p.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ini_period = True

                End If

            End If

            ' f_vaca supplies the days and f_pvaca the percent. m_p is an Integer, so a fractional
            ' percent is rounded on assignment.
            pivail = t.f_vaca
            m_p = t.f_pvaca

            ' Requires a hire date before the window and the anniversary inside it. For example, a
            ' hire on 10 March 2015 with a PA period of 1–15 March 2024 puts the anniversary
            ' 10/3/2024 inside the window. Any other Frequencia_PrimaVac value leaves ini_period
            ' False and skips payment.
            If ini_period And fing_valor < f_inicial And f_inicial <= CType(fecha_aniv, Date) And f_final >= CType(fecha_aniv, Date) Then
                anio_ing_p = Math.Truncate(CDec(DateDiff(DateInterval.Day, fing_valor, p.FechaInicial.AddMonths(-2)) / 365))
                ' For example, 12 days × 500 × 25 / 100 = 1500, with Cap1 recording the 12 days.
                conceptos("21").Total = pivail * t.SueldoDiario * (m_p / 100)
                conceptos("21").Cap1 = pivail
                If t.ClaveCompania.Trim = "009" Then
                    ' For company 009 the amount is turned into a daily figure, which is then
                    ' multiplied by diasf.
                    conceptos("21").Cap3 = conceptos("21").Total / 365
                    Dim diasf As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha_aniv)) And (p.FechaFinal >= CDate(fecha_aniv))
                    conceptos("21").Total = conceptos("21").Cap3 * diasf
                End If


                ' Uses the same ceiling logic as the proportional routine: the annual EX21
                ' accumulation reduces the ceiling, which is clamped at zero.
                If Not a_exe Is Nothing Then
                    welem = a_exe.Item("EX21")
                    If p.IsAnioInicio Then
                        prima_exe1 = prima_exe1
                    Else
                        If prima_exe1.ToString().Trim() = welem.AcumuladoAnual.ToString().Trim() Then
                            prima_exe1 = 0
                        Else
                            prima_exe1 = prima_exe1 - welem.AcumuladoAnual
                        End If
                    End If

                    If prima_exe1 < 0 Then
                        prima_exe1 = 0
                    End If
                    If prima_exe1 > conceptos("21").Total Then
                        conceptos("EX21").Total = conceptos("21").Total
                        conceptos("21").Exento = conceptos("21").Total
                        conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                    Else
                        If prima_exe1 > 0 Then
                            conceptos("EX21").Total = prima_exe1
                            conceptos("21").Exento = prima_exe1
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        ElseIf prima_exe1 = 0 Then
                            conceptos("EX21").Total = prima_exe1
                            conceptos("21").Exento = 0
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        End If
                    End If

                Else
                    ' Without annual totals, the full ceiling applies to this period's Total.
                    If prima_exe1 > (conceptos("21").Total) Then
                        conceptos("EX21").Total = conceptos("21").Total
                        conceptos("PGR1").Total += (conceptos("21").Total - prima_exe1)
                        conceptos("21").Exento = conceptos("21").Total
                        conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                    Else
                        conceptos("EX21").Total = prima_exe1


                        conceptos("21").Exento = prima_exe1
                        conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                    End If
                End If
            End If
            ' Runs even when no anniversary was paid, so in that case EX21's existing Total is
            ' added to EXEN as well.
            conceptos("EXEN").Total += conceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Handles concept 21 when it is entered by hand. An uncaptured concept keeps its existing
    ''' Total, and only the exempt split is recomputed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, t As CLS_TRABAJADORc = mTRABAJADOR,
                p As CLS_PERIODO = mPERIODO, a_exe As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES,
                welem As CLS_CONCEPTO, dprima As Double, prima_exe1 As Double

            prima_exe1 = IIf(conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            With conceptos
                'Consultar tipounidadmedida Concepto 21
                ' Tiempo = Total= Cap1*CVS*%
                ' Monto = Total= Cap3
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is a day count, and Cap2 is overwritten with the worker's percent
                        ' so the stored percent matches the one used. Otherwise Cap3 is taken as
                        ' the amount.
                        .Item("21").Cap2 = t.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * t.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If Not a_exe Is Nothing Then
                    welem = a_exe.Item("EX21")
                    If p.IsAnioInicio Then
                        dprima = prima_exe1
                    Else
                        ' Here the balance is a plain subtraction with no text comparison, and a
                        ' negative result is clamped to 0 below.
                        dprima = prima_exe1 - welem.AcumuladoAnual
                    End If

                    If dprima < 0 Then
                        dprima = 0
                    End If
                    If dprima > conceptos("21").Total Then
                        conceptos("EX21").Total = conceptos("21").Total
                        conceptos("21").Exento = conceptos("21").Total
                        conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                    Else
                        If dprima > 0 Then
                            conceptos("EX21").Total = dprima
                            conceptos("21").Exento = dprima
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        Else
                            conceptos("EX21").Total = 0
                            conceptos("21").Exento = 0
                            conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                        End If
                    End If

                Else
                    If prima_exe1 > (conceptos("21").Total) Then
                        conceptos("EX21").Total = conceptos("21").Total
                        conceptos("PGR1").Total += (conceptos("21").Total - prima_exe1)
                        conceptos("21").Exento = conceptos("21").Total
                        conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                    Else
                        conceptos("EX21").Total = prima_exe1
                        conceptos("21").Exento = prima_exe1
                        conceptos("21").Gravado = conceptos("21").Total - conceptos("21").Exento
                    End If
                End If

            End With
            ' Runs on every path, so EX21 always reaches EXEN.
            conceptos("EXEN").Total += conceptos("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount; otherwise the existing Total is kept. Either way it goes
    ''' to PGR1 and is fully Gravado.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With conceptos
                '21A
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1

                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. If all three are
    ''' zero, the previous Total stays and is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With conceptos
                ' 22
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is used only when captured. The Total is always added to PGR1 and is fully Gravado.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With conceptos
                '23
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture rule as 23, but this Total is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With conceptos
                '24
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same rule as 22: the first non-zero capture field wins, and an all-zero capture
    ''' keeps the previous Total.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With conceptos
                'cap1
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    'cap2
                    If .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        'cap3
                        If .Item("25").Cap3 <> 0 Then
                            .Item("25").Total = .Item("25").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates a captured Cap1 by the days paid. dias_Mes is the length of the month of
    ''' FechaInicial.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, p As CLS_PERIODO = mPERIODO, t As CLS_TRABAJADORc = mTRABAJADOR,
                p_dias As Double, dias_Mes As Integer

            dias_Mes = Date.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
            ' Paid days are DVIG, DVAC, SEPD and DPEND less DIASF, DIASP and DIASS, and nothing
            ' stops the result from going negative.
            p_dias = conceptos("DVIG").Total + conceptos("DVAC").Total + conceptos("SEPD").Total + conceptos("DPEND").Total
            p_dias -= conceptos("DIASF").Total + conceptos("DIASP").Total + conceptos("DIASS").Total


            If conceptos("27").Capturado Then
                ' The divisor is 30 for company 008, 15 for category C, and the month length
                ' otherwise. For example, Cap1 3000 in a 31-day month with 29 paid days gives 3000
                ' / 31 × 29 ≈ 2806.45.
                If t.ClaveCompania.Trim = "008" Then
                    conceptos.Item("27").Total = conceptos("27").Cap1 / 30 * p_dias

                ElseIf t.CategoriaFactor.Trim = "C" Then
                    conceptos.Item("27").Total = conceptos("27").Cap1 / 15 * p_dias
                Else
                    conceptos.Item("27").Total = conceptos("27").Cap1 / dias_Mes * p_dias
                End If
            End If
            ' When the concept is not captured, its existing Total is still added to PGR1.
            conceptos("PGR1").Total += conceptos("27").Total

            conceptos("27").Exento = 0
            conceptos("27").Gravado = conceptos("27").Total - conceptos("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)
        End Try
    End Function

End Class
