' Computes one worker's payroll perception concepts 20 through 27B for a period by reading and
' writing entries of a concept collection keyed by text codes such as "20", "DVAC" or "PGR1". Each
' method fills a concept's Total from captured values (Cap1, Cap2, Cap3) or from the worker's
' salary data, then splits that Total into Exento and Gravado; most also add to the shared "PGR1"
' total. Concept 21 is routed by gPARAMS02.TipoPrimaVacacional to a proportional, anniversary or
' captured variant. Each variant caps the exempt part at fifteen times a daily base, lowers it by
' the annual "EX21" accumulation when an annual collection is given, and adds the exempt part to
' "EXEN". Several methods read totals that others write: proportional 21 reads 20 and 20A, and 20A
' marks 21 as captured. The caller's order of calls therefore changes the results. Every method
' catches any exception, shows it in a MessageBox and carries on, and none of them returns a
' value, so each returns Nothing.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO
    '-----------------------------------------------------------------------------------
    '20 : "VACACIONES"                                                 GRAVADO CON ISR
    '-----------------------------------------------------------------------------------
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The inner With makes every ".Item" refer to mCONCEPTOS, so the worker's salary is
        ' reached through mTRABAJADOR explicitly. Two captured forms are accepted: Cap1 as days
        ' times the daily salary, or Cap2 as a ready amount.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            ' Worked number: Cap1 = 6 days with SueldoDiario 500 gives Total 3000.
                            ' The same day count is copied into DVAC so the day concept matches
                            ' the paid days.
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' Cap1 of zero means Cap2 is taken as the whole amount, and DVAC is
                            ' left untouched.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' When concept 20 is not captured, the amount is derived from the vacation
                        ' days already in DVAC. If DVAC is zero or negative, Total keeps whatever
                        ' it held before.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    'AQUI SE JUNTA TODO EL TOTAL PERCEPCIONES
                    .Item("PGR1").Total += .Item("20").Total

                    ' Vacation pay is fully taxable here, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '20A : VACACIONES PROPORCIONAL POR NOMINA                          GRAVADO CON ISR
    '-----------------------------------------------------------------------------------
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Accrues a per-payroll share of annual vacation pay. The daily fraction comes from the
        ' seniority table, and it is multiplied by the days paid in this payroll.
        Try
            With mCONCEPTOS
                Dim Dias_Mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim dr() As DataRow
                Dim DiasVac As Double
                Dim PArimaVaca As Double
                Dim Anos As Integer

                Dim Dias_FaCONFIANZA As Integer = 0
                ' One extra day is counted only when all of these hold: a 31-day month, a period
                ' Categoria starting with "Q", the month-end period, a TipoTrabajador starting
                ' with "C", and PagoConfianza on. Otherwise Dias_FaCONFIANZA stays 0.
                If Dias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    Dias_FaCONFIANZA = 1
                End If

                ' Completed years of service plus one. Hired December 2020 with period end
                ' January 2021 gives 0 + 1 = 1.
                Anos = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Apostrophes in the worker type are doubled so the DataTable.Select filter stays
                ' a valid string literal. antiguedad is matched against the year count as quoted
                ' text, and only the first matching row is used.
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & _
                                            "' AND antiguedad = '" & Anos & "'")

                DiasVac = 0
                ' With no matching row, DiasVac stays 0, so both 21.Cap1 and the 20A total become
                ' 0.
                If dr.Length > 0 Then
                    Dim DiasVacacion As Integer = dr(0)("dias_vacaciones")
                    PArimaVaca = dr(0)("porcentaje_prima")
                    ' VB's "/" is floating division, so 12 annual days gives 12 / 365 ≈ 0.032877
                    ' per day rather than being truncated to 0.
                    DiasVac = (DiasVacacion / 365)
                End If

                ' Marking 21 as captured with this fraction in Cap1 makes p_21_PRIMA_VACACIONAL_,
                ' if it runs afterwards, take its captured branch. That branch treats the fraction
                ' as the day count.
                .Item("21").Cap1 = DiasVac
                .Item("21").Capturado = True

                .Item("20A").Cap1 = DiasVac
                ' Worked number: 0.032877 × (DNOM 15 + DPEND 0 + 1 extra day) × SueldoDiario 500 ≈
                ' 263.01. Unlike concept 20, this total is not added to PGR1 here.
                .Item("20A").Total = DiasVac * (.Item("DNOM").Total + .Item("DPEND").Total + Dias_FaCONFIANZA) * mTRABAJADOR.SueldoDiario

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '21: PRIMA VACACIONAL                                                     NO
    '-----------------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Entry point for concept 21. A captured premium is computed and split here; otherwise
        ' work is delegated to the variant chosen by parameters.
        Try
            With mCONCEPTOS
                ' The exemption ceiling is fifteen daily units of either UMA_Diario or
                ' SalarioMinimoDf, chosen per concept. A base of 100 gives 1500.
                Dim Exento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Captured days × daily salary × premium percentage. For example, 6 × 500
                        ' × 25 / 100 = 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If

                    ' EX21 is reset before the split so that a zero Total leaves no exempt amount
                    ' from an earlier run.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' When the whole premium fits under the ceiling, it is entirely exempt.
                        ' For example, 750 against 1500 gives Exento 750 and Gravado 0.
                        If Exento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - Exento)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' Otherwise exactly the ceiling is exempt. For example, Total 2000
                            ' against 1500 gives Exento 1500 and Gravado 500.
                            .Item("EX21").Total = Exento
                            .Item("21").Exento = Exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Any TipoPrimaVacacional other than "P", "A" or "C" leaves concept 21 and
                    ' EXEN untouched.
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
    '-----------------------------------------------------------------------------------
    '21: PRIMA VACACIONAL PROPORCIONAL                                        NO
    '-----------------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional premium: a percentage of the vacation pay in concepts 20 and 20A, with the
        ' yearly exemption spread across periods through the annual EX21 accumulation.
        Try
            With mCONCEPTOS
                Dim CcExRACUM As CLS_CONCEPTO
                Dim EXENTO As Double
                Dim ExentoMaximo As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> 0 Then
                                ' Cap3 is read as a percentage of the vacation amounts. For
                                ' example, (3000 + 263.01) × 25 / 100 ≈ 815.75.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Without capture, the worker's premium percentage applies to the same base.
                    ' The combined day counts of 20 and 20A are kept in Cap1 for reference.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With an annual collection, only the part of the ceiling not yet used this year
                ' is available. At the first period of the year, the full ceiling is granted
                ' regardless of the accumulation.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    CcExRACUM = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        EXENTO = ExentoMaximo
                    Else
                        ' The comparison is done on the text forms. Equal text means the ceiling
                        ' is used up; otherwise the remainder is ceiling minus accumulated. For
                        ' example, 1500 − 900 = 600.
                        If ExentoMaximo.ToString = CcExRACUM.AcumuladoAnual.ToString Then
                            EXENTO = 0
                        Else
                            EXENTO = ExentoMaximo - CcExRACUM.AcumuladoAnual
                        End If
                    End If

                    ' A negative remainder is clamped so the exemption can never turn the premium
                    ' into more than its total in Gravado.
                    If EXENTO < 0 Then EXENTO = 0

                    If EXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf EXENTO > 0 Then
                        .Item("EX21").Total = EXENTO
                        .Item("21").Exento = EXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else

                    ' Without an annual collection, the full ceiling applies to this period alone.
                    If ExentoMaximo > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - ExentoMaximo)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = ExentoMaximo
                        .Item("21").Exento = ExentoMaximo
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Whatever exemption was settled above is added to the running EXEN total.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '21: 15 DIAS PRIMA VACACIONAL ANIVERSARIO                               MAXIMO 15
    '-----------------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary premium: the worker's full vacation days are paid once, in the period whose
        ' date window contains the hiring anniversary of the current fiscal year.
        Try
            With mCONCEPTOS
                ' Company key "003" with CategoriaFactor "S" uses the proportional rule instead.
                ' The early exit skips this method's own EXEN addition, because the proportional
                ' method adds it itself.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Exit Function
                End If


                Dim VACAS As Integer = 0
                Dim PAcc As Integer = 0
                Dim CcExRACUM As CLS_CONCEPTO
                Dim EXENTO As Double
                Dim ExentoMaximo As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A FechaIngreso equal to the default Date (CDate(Nothing)) falls back to
                ' FechaAlta.
                Dim f_ingreso As Date = IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                'Validar el 29 de febrero cuando el año no es bisiesto ( Cambio solicitado por el usuario el 2017-03-02 )


                If mPERIODO.IsBisiesto = False And f_ingreso.Day.ToString = "29" And f_ingreso.Month.ToString = "2" Then

                    ' A 29 February hire date becomes 28 February in non-leap periods, so the
                    ' anniversary text built below still parses as a real date.
                    f_ingreso = f_ingreso.AddDays(-1)
                End If
                ' The anniversary is built as day/month/fiscal-year text. CDate parses it with the
                ' current culture, so a culture that reads the day first is assumed.
                Dim Aniversario = f_ingreso.Day.ToString + "/" + f_ingreso.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                Dim Frecuencia_Prima As String
                Dim f_inicio As Date
                Dim f_fin As Date
                Dim AplicaPrimaVac As Boolean = False
                Dim DiasCalc As Double
                Dim Anios As Double

                'Quincenas--------------------------
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    f_inicio = mPERIODO.FechaInicial
                    f_fin = mPERIODO.FechaFinal
                    AplicaPrimaVac = True
                End If

                '-----------------------------------
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' "IM" and "FM" widen the window to the whole accumulation month. They let the
                    ' premium apply only in that month's first period ("IM") or last period
                    ' ("FM").
                    f_inicio = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    f_fin = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    '---Se habilito solo para esta instalacion
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        AplicaPrimaVac = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        AplicaPrimaVac = True
                    End If

                End If

                ' Assigning to Integer rounds a fractional percentage or day count with VB's
                ' banker's rounding before it is used.
                VACAS = mTRABAJADOR.f_vaca
                PAcc = mTRABAJADOR.f_pvaca

                ' Pays only when the hire date is strictly before the window and the anniversary
                ' falls inside it. For example, a worker hired 15/03/2019 with a "PA" period of
                ' 01/03/2021–15/03/2021 qualifies, while a hire inside the window does not.
                If AplicaPrimaVac = True And (f_ingreso < f_inicio And f_inicio <= CDate(Aniversario) And f_fin >= CDate(Aniversario)) Then
                    Anios = 0
                    DiasCalc = DateDiff(DateInterval.Day, f_ingreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365 'Ejemplo Calculo: Fecha Inicio 201705 y fecha Ingreso 20161101 tomamos el 20170301
                    Anios = Decimal.Truncate(DiasCalc)
                    ' Worked number: 12 days × 500 × 25 / 100 = 1500.
                    .Item("21").Total = VACAS * mTRABAJADOR.SueldoDiario * (PAcc / 100)
                    .Item("21").Cap1 = VACAS

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        CcExRACUM = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            EXENTO = ExentoMaximo
                        Else
                            ' The same text comparison as in the proportional variant, this time
                            ' with both sides trimmed.
                            If ExentoMaximo.ToString.Trim = CcExRACUM.AcumuladoAnual.ToString.Trim Then
                                EXENTO = 0
                            Else
                                EXENTO = ExentoMaximo - CcExRACUM.AcumuladoAnual
                            End If

                        End If

                        If EXENTO < 0 Then EXENTO = 0

                        If EXENTO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf EXENTO > 0 Then
                            .Item("EX21").Total = EXENTO
                            .Item("21").Exento = EXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf EXENTO = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else


                        ' Without an annual collection, anything over the ceiling goes to PGR1.
                        ' For example, 2000 against 1500 adds 500.
                        If .Item("21").Total > ExentoMaximo Then
                            .Item("EX21").Total = ExentoMaximo
                            .Item("PGR1").Total += (.Item("21").Total - ExentoMaximo)
                            .Item("21").Exento = ExentoMaximo
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If
                ' This runs even when the premium did not apply, adding whatever EX21 currently
                ' holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '21: PRIMA VACACIONAL CAPTURADA                                           NO
    '-----------------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Captured premium variant. Cap1 is taken as days at the worker's percentage, and Cap3 as
        ' a fixed amount.
        Try
            With mCONCEPTOS
                Dim CcExRACUM As CLS_CONCEPTO
                Dim EXENTO As Double
                Dim ExentoMaximo As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' The worker's percentage is written into Cap2 before use, replacing any
                        ' captured Cap2. For example, 6 × 500 × 25 / 100 = 750.
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                ' A 21 that is not captured keeps its current Total, and the exemption split below
                ' still runs on it.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    CcExRACUM = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        EXENTO = ExentoMaximo
                    Else
                        ' Unlike the other variants, there is no text comparison here: the
                        ' remainder is plain subtraction, and the next line clamps it at zero.
                        EXENTO = ExentoMaximo - CcExRACUM.AcumuladoAnual
                    End If

                    If EXENTO < 0 Then EXENTO = 0

                    If EXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf EXENTO > 0 Then
                        .Item("EX21").Total = EXENTO
                        .Item("21").Exento = EXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If ExentoMaximo > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - ExentoMaximo)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = ExentoMaximo
                        .Item("21").Exento = ExentoMaximo
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' The exempt part is added to EXEN for later totals.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '21A: DIAS PRIMA VACACIONAL EJERCICIO ANTERIOR                            NO
    '-----------------------------------------------------------------------------------
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is taken as the whole amount. When 21A is not captured, the existing Total
                ' is still added to PGR1 and fully taxed.
                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                Else
                End If

                'AQUI SE JUNTA TODO EL TOTAL PERCEPCIONES
                .Item("PGR1").Total += .Item("21A").Total


                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '22 : PREMIO POR PRODUCTIVIDAD                                     GRAVADO CON ISR
    '-----------------------------------------------------------------------------------
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 or Cap3 is used, whether or not the concept is
                ' marked as captured. If all three are zero, Total keeps its prior value.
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

                'AQUI SE JUNTA TODO EL TOTAL PERCEPCIONES
                .Item("PGR1").Total += .Item("22").Total


                ' The productivity premium is fully taxable, so Gravado equals Total.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '23 : GRATIFICACION 10 DE MAYO                                     GRAVADO CON ISR
    '-----------------------------------------------------------------------------------
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the amount; the total is then added to PGR1 and taxed
                ' in full.
                If .Item("23").Capturado = True Then
                    .Item("23").Total = .Item("23").Cap1
                Else
                End If


                'AQUI SE JUNTA TODO EL TOTAL PERCEPCIONES
                .Item("PGR1").Total += .Item("23").Total


                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------------------------
    '24 : PAGO EN EXCESO DE PRESTAMO INFONAC                           GRAVADO CON ISR
    '-----------------------------------------------------------------------------------
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '24: p/pago en exceso
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    ' The captured amount is stored negated. For example, Cap1 200 gives Total
                    ' −200 and Gravado −200, and unlike its neighbours it is not added to PGR1.
                    .Item("24").Total = .Item("24").Cap1 * -1
                Else

                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------
    '25 : INCENTIVO                                                    GRAVADO CON ISR
    '-----------------------------------------------------------------------------------
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '25: INCENTIVO
        Try
            With mCONCEPTOS
                ' Same selection as concept 22: the first nonzero captured value becomes the
                ' Total.
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    If .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        If .Item("25").Cap3 <> 0 Then
                            .Item("25").Total = .Item("25").Cap3
                        End If
                    End If
                End If

                'AQUI SE JUNTA TODO EL TOTAL PERCEPCIONES
                .Item("PGR1").Total += .Item("25").Total


                ' Fully taxable, with Gravado equal to Total.
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------
    '27 : AYUDA  POR RENTA 
    '----------------------------------------------------
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prorates a captured amount, taken as a full period figure, over the days actually
        ' counted in this payroll.
        Try
            With mCONCEPTOS
                Dim Dias_Mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim TOTAL_DIAS As Double

                ' Paid days are the sum of DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP and
                ' DIASS. For example, 15 + 0 + 0 + 0 − 1 = 14.
                TOTAL_DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                TOTAL_DIAS -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                If .Item("27").Capturado = True Then
                    ' The divisor depends on the worker: company key "008" uses 30,
                    ' CategoriaFactor "C" uses 15, and everyone else uses the days of the period's
                    ' starting month. For example, 3000 / 30 × 14 = 1400, while 3000 / 31 × 14 ≈
                    ' 1354.84.
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * (TOTAL_DIAS)
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * (TOTAL_DIAS)
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / Dias_Mes) * (TOTAL_DIAS)
                        End If

                    End If
                End If

                ' Added to PGR1 even when not captured, in which case the Total already held is
                ' used.
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 becomes the whole amount, which is added to PGR1 and taxed in full.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                Else
                End If

                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
End Class
