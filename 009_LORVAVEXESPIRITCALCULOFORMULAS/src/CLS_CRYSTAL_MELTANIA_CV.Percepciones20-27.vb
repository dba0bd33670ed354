' Calculates a worker's vacation pay, vacation premium and several other earnings concepts (keys
' 20 through 27) for one period, writing Total, Exento and Gravado into the shared concept
' collection. All methods read and change the same mCONCEPTOS items, so call order matters: p_20
' and p_20A fill concepts 20 and 20A before the proportional premium reads them, and p_20A marks
' concept 21 as captured, which sends p_21 down its captured branch. p_21 chooses the
' proportional, anniversary or captured premium routine by company, category and gPARAMS02
' settings; those routines share an exemption capped at fifteen days of UMA or minimum wage,
' reduced by the exemption already used this year when yearly accumulations are given. Most
' methods add their concept's total into PGR1, and the premium routines add the exempt part into
' EXEN. Each method catches any exception, shows it in a message box and returns no value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes vacation pay (concept 20) and adds all of it to PGR1 as taxable income.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured Cap1 is a day count, and a captured Cap2 is a fixed amount used
                    ' only when Cap1 is zero. Example: Cap1 = 6 days with SueldoDiario 400 gives a
                    ' Total of 2400.
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC so that other concepts reading
                            ' DVAC see the same vacation days.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If nothing was captured, the days come from DVAC's total. When that
                        ' total is zero or negative, concept 20 keeps whatever Total it already
                        ' had.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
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
    ''' Computes the proportional vacation pay accrued during the payroll days (concept 20A) and
    ''' leaves the same yearly proportion in concept 21 for the premium calculation.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ndiasmes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiastrabajMes As Integer = 0
                'solamente para empleados de Confianza
                If ndiasmes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    DiastrabajMes = 1
                End If

                Dim antig As Integer
                ' Completed years of service plus one give the seniority row to look up.
                ' Example: hired December 2020 and a period ending January 2021 give 0 + 1 = 1.
                antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The seniority row is matched by worker type and by the seniority number written
                ' as text. If no row matches, DiasV stays 0, so both 20A's total and 21's
                ' proportion become zero.
                Dim tipoi() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                Dim DiasV As Double = 0
                If tipoi.Length > 0 Then
                    Dim DVacaciones As Integer = tipoi(0)("dias_vacaciones")
                    Dim PPrimadeVac As Double = tipoi(0)("porcentaje_prima")
                    ' Converts the yearly vacation days into a per-day proportion. Example: 12
                    ' days / 365 ≈ 0.032877. PPrimadeVac is read from the row but is not used in
                    ' this calculation.
                    DiasV = DVacaciones / 365
                End If
                .Item("21").Cap1 = DiasV 'signigica proporcion de vacaciones y de prima vac
                ' Flagging 21 as captured with a nonzero Cap1 makes a later p_21 call use its
                ' captured branch, which multiplies this proportion by SueldoDiario and f_pvaca.
                .Item("21").Capturado = True
                .Item("20A").Cap1 = DiasV
                ' Example: a proportion of 0.032877 times (DNOM 15 + DPEND 0 + 1 extra day) times
                ' salary 500 gives about 263.01. This total is fully taxable and is not added to
                ' PGR1 here.
                .Item("20A").Total = DiasV * (.Item("DNOM").Total + .Item("DPEND").Total + DiastrabajMes) * mTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). It either prices a captured value
    ''' directly or hands off to one of the three premium routines.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The exemption cap is fifteen days of either the daily UMA or the minimum wage,
                ' depending on the concept's Exento_UMA flag. Example: a UMA_Diario of 100 gives a
                ' cap of 1500.
                Dim mExento21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 means days, or the proportion left by p_20A, and the premium
                        ' percentage comes from f_pvaca. Example: 12 days × 500 × 25/100 = 1500.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' When the cap exceeds the premium, the whole premium is exempt. Otherwise
                        ' the cap is exempt and the rest is taxable. Example: a total of 2000 with
                        ' a cap of 1800 gives Exento 1800 and Gravado 200. Unlike the three
                        ' routines below, this captured branch does not add EX21 into EXEN.
                        If mExento21 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - mExento21
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mExento21
                            .Item("21").Exento = mExento21
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                Else
                    'solamente para la compañía 003
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                        ' For other companies, the premium type parameter decides the routine. Any
                        ' value other than "P", "A" or "C" leaves concept 21 unchanged.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the vacation premium as a percentage of the vacation pay already computed in
    ''' concepts 20 and 20A, then splits it into exempt and taxable parts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExento21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            ' Cap3 is a percentage applied to the combined vacation pay. Example:
                            ' (2400 + 263) × 25/100 = 665.75.
                            If .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If

                Else
                    ' The uncaptured path depends on p_20 and p_20A having already set their
                    ' totals in this run. Cap1 records the combined days and proportion that the
                    ' premium was based on.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With yearly accumulations available, the exemption is whatever part of the cap
                ' is still unused this year. At the start of the year the full cap applies.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    Dim AcumuladoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                    Dim mMontoExento As Double
                    If mPERIODO.IsAnioInicio = True Then
                        mMontoExento = mExento21
                    Else
                        ' Both values are compared through their text forms. When they match, the
                        ' yearly exemption is treated as used up.
                        If mExento21.ToString() = AcumuladoAnual.AcumuladoAnual.ToString() Then
                            mMontoExento = 0
                        Else
                            mMontoExento = mExento21 - AcumuladoAnual.AcumuladoAnual
                        End If
                    End If
                    ' A negative remainder, meaning more was exempted earlier than the cap allows,
                    ' is clamped to zero so the premium is fully taxable.
                    If mMontoExento < 0 Then mMontoExento = 0

                    ' Example: a cap of 1500 with 1000 already used leaves 500. A premium of 800
                    ' then gives Exento 500 and Gravado 300.
                    If mMontoExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mMontoExento > 0 Then
                        .Item("EX21").Total = mMontoExento
                        .Item("21").Exento = mMontoExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without yearly data, the cap is applied to this period alone, using the same
                    ' split as the captured branch of p_21.
                    If mExento21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - mExento21
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExento21
                        .Item("21").Exento = mExento21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' The exempt premium is added into the running EXEN total on every pass through
                ' this method.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium only when the worker's hiring anniversary in the current fiscal
    ''' year falls inside the eligible window. Company "003" with category "S" is redirected to the
    ''' proportional routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasVaca As Integer = 0
            Dim PorcentajePVac As Integer = 0
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Dim mExento21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A hire date of Nothing falls back to the worker's registration date,
                    ' FechaAlta.
                    Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    ' A February 29 hire date is moved to February 28 in a non-leap period, so the
                    ' anniversary text forms a valid date. Example: a hire on 29/2/2016 with
                    ' fiscal year 2023 becomes 28/2.
                    If mPERIODO.IsBisiesto = False And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                        FechaIngreso = FechaIngreso.AddDays(-1)
                    End If

                    ' The anniversary is built as day/month/year text and later parsed with CDate,
                    ' so it depends on the current culture reading the day first.
                    Dim fechaAniversario As String = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                    Dim FechaInicioPV As Date
                    Dim FechaFinalPV As Date
                    Dim bExistePV As Boolean = False
                    ' With frequency "PA", the window is the period itself and every period is
                    ' eligible.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        FechaInicioPV = mPERIODO.FechaInicial
                        FechaFinalPV = mPERIODO.FechaFinal
                        bExistePV = True
                    End If
                    ' With "IM" or "FM", the window is the whole accumulation month, but only its
                    ' first period ("IM") or last period ("FM") qualifies. Any other frequency
                    ' leaves bExistePV false, so no premium is computed.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        FechaInicioPV = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        FechaFinalPV = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then bExistePV = True
                        If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then bExistePV = True
                    End If

                    DiasVaca = mTRABAJADOR.f_vaca
                    PorcentajePVac = mTRABAJADOR.f_pvaca
                    ' The worker must have been hired before the window starts, and the
                    ' anniversary must fall within the window. Example: a hire on 10/3/2018 with a
                    ' period from 1/3/2024 to 15/3/2024 qualifies, and the premium is f_vaca ×
                    ' SueldoDiario × f_pvaca/100.
                    If bExistePV = True And FechaIngreso < FechaInicioPV And (FechaInicioPV <= CDate(fechaAniversario)) And (FechaFinalPV >= CDate(fechaAniversario)) Then
                        Dim mAños As Double = Decimal.Truncate(DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                        .Item("21").Total = DiasVaca * mTRABAJADOR.SueldoDiario * (PorcentajePVac / 100)
                        .Item("21").Cap1 = DiasVaca
                        'solo para la compañía 009
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            ' Cap3 holds the yearly premium divided by 365, a per-day amount that
                            ' is then multiplied by a day count.
                            .Item("21").Cap3 = .Item("21").Total / 365
                            Dim diasPV As Integer = DateDiff("d", "16/01/2014", CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & DateTime.Now.Year)) And (mPERIODO.FechaFinal >= CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & DateTime.Now.Year))

                            .Item("21").Total = .Item("21").Cap3 * diasPV
                        End If
                        ' Uses the same yearly exemption logic as the proportional routine: the
                        ' remaining cap is clamped at zero, then applied in full, in part or not
                        ' at all.
                        If mCONCEPTOSANUALES IsNot Nothing Then
                            Dim AcumuladoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                            Dim mMontoExento As Double
                            If mPERIODO.IsAnioInicio = True Then
                                mMontoExento = mExento21
                            Else
                                If mExento21.ToString.Trim = AcumuladoAnual.AcumuladoAnual.ToString.Trim Then
                                    mMontoExento = 0
                                Else
                                    mMontoExento = mExento21 - AcumuladoAnual.AcumuladoAnual
                                End If

                            End If
                            If mMontoExento < 0 Then mMontoExento = 0
                            If mMontoExento > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mMontoExento > 0 Then
                                .Item("EX21").Total = mMontoExento
                                .Item("21").Exento = mMontoExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mMontoExento = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without yearly data, any premium above the cap goes into PGR1 and
                            ' the cap is exempt. Otherwise the whole premium is exempt.
                            If .Item("21").Total > mExento21 Then
                                .Item("EX21").Total = mExento21
                                .Item("PGR1").Total += .Item("21").Total - mExento21
                                .Item("21").Exento = mExento21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' This runs even when no premium was paid this period, so EXEN then receives
                    ' whatever EX21 already holds.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices a premium that was entered directly, then splits it using the same exemption rules as
    ''' the other routines.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExento21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    ' With a captured day count, the percentage is taken from f_pvaca and stored
                    ' in Cap2 before the premium is computed. Otherwise Cap3 is a fixed amount. If
                    ' nothing was captured, Total keeps its current value.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                If mCONCEPTOSANUALES IsNot Nothing Then
                    Dim AcumuladoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                    Dim mMontoExento As Double
                    If mPERIODO.IsAnioInicio = True Then
                        mMontoExento = mExento21
                    Else
                        ' Unlike the other routines, this branch does not compare text forms. The
                        ' remainder is the cap minus the year's accumulated exemption, clamped at
                        ' zero below.
                        mMontoExento = mExento21 - AcumuladoAnual.AcumuladoAnual

                    End If
                    If mMontoExento < 0 Then mMontoExento = 0

                    If mMontoExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mMontoExento > 0 Then

                        .Item("EX21").Total = mMontoExento
                        .Item("21").Exento = mMontoExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If mExento21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - mExento21
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExento21
                        .Item("21").Exento = mExento21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Previous-year vacation premium (concept 21A): a captured amount that is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Productivity award (concept 22): uses the first nonzero of Cap1, Cap2 or Cap3 regardless of
    ''' the Capturado flag. If all three are zero, the existing Total is kept.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 23: a captured amount that is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado = True Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overpayment discount (concept 24): the captured amount is negated and is not added to PGR1.
    ''' Example: Cap1 300 gives a Total and Gravado of -300.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incentive (concept 25): follows the same first-nonzero rule over Cap1, Cap2 and Cap3 as
    ''' concept 22.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Prorates a captured monthly rent allowance (concept 27) over the days actually counted in
    ''' the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim factor As Double
                Dim ndia As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Payable days are the sum of the DVIG, DVAC, SEPD and DPEND totals, minus the
                ' DIASF, DIASP and DIASS totals.
                factor = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                factor = factor - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                If .Item("27").Capturado = True Then
                    ' LA COMPAÑÍA 008 SOLICITA QUE SEA ENTRE 30
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        ' The daily rate divides the monthly amount by 30 for company "008", by 15
                        ' for category "C", and otherwise by the days in the period's month.
                        ' Example: 3000 / 31 × 15 days ≈ 1451.61. If the concept is not captured,
                        ' its existing Total is kept.
                        .Item("27").Total = (.Item("27").Cap1 / 30) * factor
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = (.Item("27").Cap1 / 15) * factor
                    Else
                        .Item("27").Total = (.Item("27").Cap1 / ndia) * factor

                    End If

                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


End Class
