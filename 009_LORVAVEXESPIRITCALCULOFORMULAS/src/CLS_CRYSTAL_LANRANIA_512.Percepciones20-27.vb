' Computes a group of payroll concepts (vacations, vacation premium, bonuses, a discount, an
' incentive and a rent aid) for one worker and period by reading and writing items of a concept
' collection keyed by codes such as "20", "21" or "PGR1". Each routine sets an item's Total and
' splits it into Exento and Gravado. Most also add the Total to the running "PGR1" item, and the
' vacation-premium variants add their exempt part, kept in "EX21", to "EXEN". The premium entry
' point p_21_PRIMA_VACACIONAL_ chooses among proportional, anniversary and captured variants from
' the company key, worker category and gPARAMS02 settings. The proportional variant reads the
' totals of "20" and "20A", so those must be computed first for it to see current values, and
' p_20A_VacacionesProporcionNom marks "21" as captured. Every routine catches its own exceptions
' and shows a message box instead of passing them on, leaving whatever updates were already made.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PROCESO
Imports LORVAVEX.ESPIRIT.MOD_MENSAJES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_LANRANIA_512

    Implements I_FORMULARIO
#Region " PERSEPCIONES "
    ''' <summary>
    ''' Vacation pay for concept "20". A captured day count in Cap1 is priced at the daily salary
    ''' and copied into DVAC.Cap1, and a captured Cap1 of 0 takes Cap2 as the amount. Uncaptured, it
    ''' uses DVAC.Total as the day count when that is positive (3 days at 400 gives 1200) and
    ''' records the days in Cap1. If neither applies, Total keeps whatever it held before and is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Any exception is only reported in a message box; the function returns normally, and
        ' changes made before the failure stay in the collection.
        Try


            With mTRABAJADOR
                ' Inside this inner With a leading dot refers to the concept collection; worker
                ' fields are written out with mTRABAJADOR.
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2

                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' The whole amount goes to PGR1, and with Exento forced to 0 all of it is
                    ' taxed.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function


    ' //VACACIONES PROPORCIONALES HISTORIAL (b) VACAIONES PAGADAS ANTES CORTE POR NOMINA 

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Proportional vacation pay, stored in "20A", for days paid by payroll. The yearly
        ' vacation days from the integration table for the worker's type and seniority become a
        ' per-day fraction, which is applied to the DNOM and DPEND day counts at the daily salary.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS


                        ''///AQUI VA EL CALCULO DE VACACIONES PROPORCIONALES POR EL PERIODO QUE NO SE HA PAGADO
                        Dim mDiasMesDeInicioPeriodo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' One extra day is paid only when the period starts in a 31-day month, the
                        ' period category begins with "Q", it is the month's closing period, the
                        ' worker type begins with "C" and gPARAMS02.PagoConfianza is set;
                        ' otherwise it is 0.
                        Dim _PagoDiasVacacionesAdic As Integer = 0

                        If mDiasMesDeInicioPeriodo = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            _PagoDiasVacacionesAdic = 1

                        End If

                        ' Completed years of service plus one. A hire in December with a period
                        ' ending the next January gives 0 + 1 = 1.
                        Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                           mPERIODO.FechaFinal) + 1
                        ' Rows whose CLAVE_FACTOR equals the trimmed worker type, with single
                        ' quotes doubled so the filter expression stays valid, and whose
                        ' antiguedad matches the seniority; only the first match is used.
                        Dim mDIASVACBASEIS As DataRow() =
                        dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") &
                                                   "' AND antiguedad = '" & mAntiguedad & "'")
                        Dim mPorc As Double = 0
                        ' With no matching row mPorc stays 0, so both 21.Cap1 and the 20A total
                        ' come out as 0.
                        If mDIASVACBASEIS.Length > 0 Then
                            Dim mDiasVac As Integer = CInt(mDIASVACBASEIS(0).Item("dias_vacaciones"))
                            Dim mPORCPRIMA As Double = CDbl(mDIASVACBASEIS(0).Item("porcentaje_prima"))

                            ' Fraction of a vacation day earned per calendar day; 12 vacation days
                            ' give 12 / 365 ≈ 0.0329.
                            mPorc = mDiasVac / 365
                        End If



                        ' Concept 21 is marked as captured with this fraction in Cap1, so a later
                        ' call to p_21_PRIMA_VACACIONAL_ takes its captured branch and prices Cap1
                        ' there.
                        .Item("21").Cap1 = mPorc
                        .Item("21").Capturado = True

                        .Item("20A").Cap1 = mPorc
                        ' Example: fraction 12/365, DNOM 15, DPEND 0, one extra day and a daily
                        ' salary of 400 give 12/365 × 16 × 400 ≈ 210.41. This total is fully taxed
                        ' and, unlike concept 20, is not added to PGR1 here.
                        .Item("20A").Total = (mPorc * (.Item("DNOM").Total + .Item("DPEND").Total + _PagoDiasVacacionesAdic) * mTRABAJADOR.SueldoDiario)
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Entry point for the vacation premium, concept "21". A captured value is priced here
    ''' directly. Otherwise the work goes to the proportional, anniversary or captured variant,
    ''' chosen by company key, worker category and gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mUMA As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            ' The exempt cap is 15 days of either the daily UMA or the minimum
                            ' wage, depending on the concept's Exento_UMA flag; with a daily UMA
                            ' of 100 the cap is 1500. IIf evaluates both values before choosing.
                            mUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                ' Cap1 is a day count priced at the daily salary and the worker's
                                ' premium percentage f_pvaca, so 12 days at 400 with 25% give
                                ' 1200. Otherwise Cap2 is a ready amount, and with neither set the
                                ' premium is 0.
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                ' EX21 starts from 0 on every captured calculation; unlike the
                                ' variants, this path does not add it to EXEN.
                                .Item("EX21").Total = 0

                                ' A premium at or below 0 leaves EX21 at 0 and Exento and Gravado
                                ' as they were.
                                If .Item("21").Total > 0 AndAlso .Item("21").Total <> 0 Then
                                    ' Below the cap the whole premium is exempt. At or above it
                                    ' only the cap is exempt, so a 2000 premium with a 1500 cap
                                    ' leaves 500 taxed.
                                    If mUMA > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - mUMA)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = mUMA
                                        .Item("21").Exento = mUMA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    End If
                                End If
                            Else

                                ' Company 003 gets a premium here only when its trimmed
                                ' CategoriaFactor is "C", and then always by the anniversary rule;
                                ' other 003 categories get nothing from this branch.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                                    ' Any other company follows the global setting: "P" is
                                    ' proportional, "A" anniversary and "C" captured; any other
                                    ' value computes nothing.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then : p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then : p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then : p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    End If
                                End If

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
    ''' Vacation premium as a percentage of the vacation pay already computed in concepts 20 and
    ''' 20A, followed by the exemption split against the yearly cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mUMA As Double
        Dim mEx As Double
        Dim mAcumulado As CLS_CONCEPTO

        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        mUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ' Cap3 is a percentage of the vacation pay; with 20 and 20A totalling
                            ' 1410.41 and a Cap3 of 25, the premium is 352.60.
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else

                            ' Uncaptured, the worker's f_pvaca percentage is applied to the same
                            ' sum, and Cap1 records the sum of the Cap1 values of 20 and 20A.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If

                        ' With the annual collection available, the exemption is what remains of
                        ' the yearly cap after the EX21 already accumulated this year.
                        If Not mCONCEPTOSANUALES Is Nothing Then

                            mAcumulado = mCONCEPTOSANUALES.Item("EX21")

                            ' The first period of the year gets the whole cap; later, a cap of
                            ' 1500 with 1000 accumulated leaves 500. The ToString comparison gives
                            ' 0 when both values print alike, which the subtraction would also
                            ' give for equal values.
                            If mPERIODO.IsAnioInicio Then
                                mEx = mUMA
                            Else
                                If mUMA.ToString = mAcumulado.AcumuladoAnual.ToString Then
                                    mEx = 0
                                Else
                                    mEx = mUMA - mAcumulado.AcumuladoAnual
                                End If
                            End If

                            If mEx < 0 Then mEx = 0 '//NO PUEDE SER NEGATIVO

                            ' Worked split: 500 remaining against a 352.60 premium exempts it all,
                            ' 200 remaining exempts 200 and taxes 152.60, and nothing remaining
                            ' taxes all of it.
                            If mEx > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mEx > 0 Then
                                .Item("EX21").Total = mEx
                                .Item("21").Exento = mEx
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        Else
                            ' Without annual data the cap applies to this period alone: a positive
                            ' premium below it is fully exempt; otherwise the cap is exempted and
                            ' the rest taxed.
                            If mUMA > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - mUMA)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mUMA
                                .Item("21").Exento = mUMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If
                        ' Whichever branch ran, the exempt part is added to the running EXEN
                        ' total.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium paid in one go when the worker's hiring anniversary falls inside the window
    ''' set by gPARAMS02.Frecuencia_PrimaVac, followed by the same yearly exemption split as the
    ''' proportional variant. Company 003 workers whose CategoriaFactor is exactly "S" are handed to
    ''' the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(
                                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                                                        )

        Dim mDiasVac As Integer = 0
        Dim mPDiasVac As Integer = 0
        Dim mUMA As Double
        Dim mEx As Double
        Dim mAcumulado As CLS_CONCEPTO
        Dim mIngreso As Date
        Dim mAniv As String
        Dim mIniPeriodo As Date
        Dim mFinPeriodo As Date
        ' Stays False unless the frequency setting allows payment in this period; while False no
        ' premium is computed.
        Dim mTomaVac As Boolean = False


        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            mUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' A FechaIngreso equal to the default Date counts as missing, and
                            ' FechaAlta is used in its place.
                            mIngreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            ' A 29 February hire date becomes 28 February when the period is not
                            ' in a leap year, so the anniversary string below forms a valid date.
                            If Not mPERIODO.IsBisiesto And mIngreso.Day.ToString = "29" And mIngreso.Month.ToString = "2" Then
                                mIngreso = mIngreso.AddDays(-1)
                            End If

                            ' Anniversary in the fiscal year as a day/month/year string. CDate
                            ' parses it with the current culture, so that culture must read dates
                            ' day first.
                            mAniv = (mIngreso.Day.ToString) & "/" & (mIngreso.Month.ToString) & "/" & mPERIODO.Ejercicio.ToString.Trim

                            ' Annual mode: the window is the period itself, and payment is always
                            ' allowed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then ''' Pago Anual
                                mIniPeriodo = mPERIODO.FechaInicial
                                mFinPeriodo = mPERIODO.FechaFinal
                                mTomaVac = True
                            End If

                            ' Monthly modes: the window is the whole accumulation month, and
                            ' payment is allowed only in its first period ("IM") or its last
                            ' period ("FM"). Any other setting leaves no payment window.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                mIniPeriodo = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                mFinPeriodo = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then : mTomaVac = True : End If
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then : mTomaVac = True : End If


                            End If

                            mDiasVac = mTRABAJADOR.f_vaca
                            mPDiasVac = mTRABAJADOR.f_pvaca

                            ' Pays only workers hired before the window starts whose anniversary
                            ' falls in it. Hired 10/3/2015 with "FM", month 3 and year 2024 gives
                            ' the window 1/3/2024 to 31/3/2024, so the premium is paid in March's
                            ' last period.
                            If mTomaVac And mIngreso < mIniPeriodo And mIniPeriodo <= CDate(mAniv) And mFinPeriodo >= CDate(mAniv) Then

                                Dim mAntiguedadACORTAR As Double

                                mAntiguedadACORTAR = System.Math.Truncate(DateDiff(DateInterval.Day, mIngreso, CType(mPERIODO.FechaInicial.AddMonths(-2), Date)) / 365)

                                ' Full-year premium of f_vaca days × daily salary × f_pvaca
                                ' percent, e.g. 12 × 400 × 25% = 1200; Cap1 records the days.
                                .Item("21").Total = mDiasVac * mTRABAJADOR.SueldoDiario * (mPDiasVac / 100)
                                .Item("21").Cap1 = mDiasVac
                                ' For company 009 the amount per day (Total / 365) is stored in
                                ' Cap3, and Total is recomputed from it.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    .Item("21").Total = .Item("21").Cap3 * CInt(DateDiff(DateInterval.Day, CType("16/01/2014", Date), CType((mIngreso.Day.ToString) & "/" & (mIngreso.Month.ToString) & "/" & mPERIODO.Ejercicio, Date)) And (mPERIODO.FechaFinal >= (CType((mIngreso.Day.ToString) & "/" & (mIngreso.Month.ToString) & "/" & mPERIODO.Ejercicio, Date))))
                                End If

                                If Not mCONCEPTOSANUALES Is Nothing Then

                                    mAcumulado = mCONCEPTOSANUALES.Item("EX21")

                                    ' Same remaining-cap rule as the proportional variant; the
                                    ' string comparison trims both sides first.
                                    If mPERIODO.IsAnioInicio Then
                                        mEx = mUMA
                                    Else
                                        If mUMA.ToString.Trim = mAcumulado.AcumuladoAnual.ToString.Trim Then
                                            mEx = 0
                                        Else
                                            mEx = mUMA - mAcumulado.AcumuladoAnual
                                        End If
                                    End If

                                    If mEx < 0 Then mEx = 0 '//NO PUEDE SER NEGATIVO

                                    ' Since mEx was clamped at 0, these three branches cover every
                                    ' case.
                                    If mEx > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf mEx > 0 Then
                                        .Item("EX21").Total = mEx
                                        .Item("21").Exento = mEx
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf mEx = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    End If
                                Else
                                    If mUMA > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = mUMA
                                        .Item("PGR1").Total += (.Item("21").Total - mUMA)
                                        .Item("21").Exento = mUMA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If

                            End If
                            ' Runs even when no premium was computed this period, adding whatever
                            ' EX21 already holds to EXEN.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium taken from captured values, followed by the yearly exemption split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mUMA As Double
        Dim mEx As Double
        Dim mAcumulado As CLS_CONCEPTO

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        mUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If .Item("21").Capturado Then
                            ' A captured day count overwrites Cap2 with the worker's f_pvaca
                            ' percentage before pricing, and a zero Cap1 makes Cap3 the amount.
                            ' When the concept is not captured, Total keeps its earlier value.
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then

                            mAcumulado = mCONCEPTOSANUALES.Item("EX21")

                            ' Unlike the other variants there is no string comparison: the
                            ' remaining cap is simply the cap minus the accumulated EX21, clamped
                            ' at 0.
                            If mPERIODO.IsAnioInicio Then
                                mEx = mUMA
                            Else
                                mEx = mUMA - mAcumulado.AcumuladoAnual
                            End If

                            If mEx < 0 Then mEx = 0 '//NO PUEDE SER NEGATIVO

                            If mEx > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mEx > 0 Then
                                .Item("EX21").Total = mEx
                                .Item("21").Exento = mEx
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Same single-period split as the proportional variant when no annual
                            ' collection is given.
                            If mUMA > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - mUMA)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mUMA
                                .Item("21").Exento = mUMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                        ' The exempt part is added to EXEN on every path.
                        .Item("EXEN").Total += .Item("EX21").Total


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prior-year vacation premium: a captured Cap1 is the amount; otherwise the earlier Total
    ''' stands. The amount is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("21A").Capturado Then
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
    ''' Productivity bonus: the first non-zero of Cap1, Cap2 and Cap3 becomes the Total, whether or
    ''' not the concept is marked captured. With all three at 0 the earlier Total is kept. The
    ''' amount is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Gratification: a captured Cap1 becomes the Total, which is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("23").Capturado Then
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


#End Region

#Region " DEDUCIONES "
    ''' <summary>
    ''' Excess-payment discount: a captured Cap1 of 500 becomes a Total of -500. It is not added to
    ''' PGR1, and Gravado carries the same negative amount.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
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
    ''' Incentive: the same first-non-zero rule as the productivity bonus, and the result is added
    ''' to PGR1 as a positive amount even though it sits among the deductions.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region " AYUDAS "
    ''' <summary>
    ''' Rent aid for concept 27, prorated by the days the worker counts in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS


                        Dim mDiasMesDeInicioPeriodo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' Paid days are DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS;
                        ' if the subtracted days exceed the others, both the count and the aid are
                        ' negative.
                        Dim mdiasaplica As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        mdiasaplica = mdiasaplica - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                        If .Item("27").Capturado Then


                            ' Cap1 is a monthly amount divided by 30 for company 008, by 15 for
                            ' category "C", and otherwise by the days in the month the period
                            ' starts in. A Cap1 of 3000 over 15 paid days gives 1500, 3000 or, in
                            ' a 31-day month, 1451.61.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = (.Item("27").Cap1 / 30) * mdiasaplica
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("27").Total = (.Item("27").Cap1 / 15) * mdiasaplica
                            Else
                                .Item("27").Total = (.Item("27").Cap1 / mDiasMesDeInicioPeriodo) * mdiasaplica
                            End If
                        End If


                        ' An uncaptured concept keeps its earlier Total; either way it is added to
                        ' PGR1 and fully taxed.
                        .Item("PGR1").Total += .Item("27").Total
                        .Item("27").Exento = 0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function


#End Region


End Class
