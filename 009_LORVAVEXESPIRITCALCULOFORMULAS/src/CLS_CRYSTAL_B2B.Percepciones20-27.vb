' Computes earning concepts 20 to 27 for one worker in one period: vacation pay, proportional
' vacation, the vacation premium and its variants, prior-year premium, productivity award,
' gratification, over-payment discount, incentive and rent aid. Each method writes Total, Exento
' and Gravado into the shared concept collection, which is keyed by concept code. Amounts come
' either from captured values (Capturado, Cap1 to Cap3) or from daily salary, day counters such as
' DVAC, DNOM, DPEND and DVIG, and worker factors, and most methods add their amount to the PGR1
' accumulator. p_21_PRIMA_VACACIONAL_ either splits a captured premium itself or dispatches to the
' proportional, anniversary or captured variant, each of which caps the exempt part at 15 daily
' UMA or minimum wages and adds EX21 into EXEN. Order matters: 20 and 20A must run before the
' proportional premium reads their totals, and 20A marks 21 as captured.
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports MinetraCore
Imports Procnasa
Imports Los.CalculoISR
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay (20) is a captured day count in Cap1 times daily salary, or the fixed captured
    ''' amount in Cap2. Without capture it is DVAC days times daily salary. For example, 6 days at
    ''' 500 gives 3000. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '25/05/2021

        Try
            Dim mTrabajador1 = mTRABAJADOR, mConceptos1 = mCONCEPTOS

            If mConceptos1.Item("20").Capturado Then
                ' Cap1 is tested as a Boolean, so any nonzero day count counts as true, and a
                ' count of 0 falls through to the amount in Cap2.
                If mConceptos1.Item("20").Cap1 Then
                    mConceptos1.Item("20").Total = mConceptos1("20").Cap1 * mTrabajador1.SueldoDiario
                    ' Copies the captured days into DVAC's Cap1, so the day counter matches the
                    ' days paid.
                    mConceptos1.Item("DVAC").Cap1 = mConceptos1.Item("20").Cap1
                Else
                    mConceptos1("20").Total = mConceptos1("20").Cap2
                End If
            Else
                ' When DVAC is zero or negative, 20 keeps whatever Total it already had.
                If mConceptos1.Item("DVAC").Total > 0 Then
                    mConceptos1.Item("20").Total = mTrabajador1.SueldoDiario * mConceptos1.Item("DVAC").Total
                    mConceptos1.Item("20").Cap1 = mConceptos1.Item("DVAC").Total
                End If
            End If

            ' Adds to PGR1 whichever Total 20 now holds, including one left over from an earlier
            ' value.
            mConceptos1.Item("PGR1").Total += mConceptos1.Item("20").Total
            mConceptos1("20").Exento = 0
            mConceptos1.Item("20").Gravado = mConceptos1("20").Total - mConceptos1("20").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20_VACACIONES_: " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation (20A) turns the vacation days from dbTIPOSINTEGRACION for this worker
    ''' type and seniority into a daily factor (days / 365). It then multiplies that factor by the
    ''' payroll days DNOM + DPEND, plus an optional extra day, and by daily salary. For example, 12
    ''' days gives 0.032877, and with 15 payroll days at 400 the result is 0.032877 * 15 * 400 =
    ''' 197.26. The amount is fully taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '29/07/2021

        Try
            Dim mConceptos1 = mCONCEPTOS, mTRABAJADOR1 = mTRABAJADOR, mPERIODO1 = mPERIODO
            ' Number of days in the month of the period's start date.
            Dim dias As Integer = DateTime.DaysInMonth(VB.Year(mPERIODO1.FechaInicial), VB.Month(mPERIODO1.FechaInicial))
            Dim isBISIESTO As Integer = 0
            ' The extra day is added only when all of these hold: the month has 31 days, the
            ' period category starts with Q, the period closes its month, the worker type starts
            ' with C and PagoConfianza is on. Because And does not short-circuit, every operand is
            ' evaluated even when an earlier one is false.
            If dias = 31 And VB.Mid(mPERIODO1.Categoria, 1, 1) = "Q" And mPERIODO1.IsMesFin And VB.Mid(mTRABAJADOR1.TipoTrabajador.Trim(), 1, 1) = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                isBISIESTO = 1
            End If
            ' Completed years of service plus one; a year counts only once its anniversary
            ' has been reached. For example, entry 15/12/2020 and period end 10/01/2021 give 0
            ' + 1 = 1.
            Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1, mConacepto As Double = 0
            ' Single quotes in the worker type are doubled so the DataTable.Select filter stays
            ' valid; seniority is compared as a quoted value.
            Dim dtfitrow() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
            ' With no matching row the factor stays 0, so 20A's Total and 21's Cap1 both become 0.
            If dtfitrow.Length > 0 Then
                ' Only the first matching row is used.
                Dim diasvacaciones As Integer = dtfitrow(0)("dias_vacaciones"), porcentajePrima As Double = dtfitrow(0)("porcentaje_prima")
                mConacepto = (CDbl(diasvacaciones) / 365)
            End If
            ' Marks 21 as captured with this factor in Cap1, so when p_21_PRIMA_VACACIONAL_ runs
            ' afterwards it takes its captured branch.
            mConceptos1.Item("21").Cap1 = mConacepto : mConceptos1.Item("21").Capturado = True
            mConceptos1.Item("20A").Cap1 = mConacepto
            mConceptos1.Item("20A").Total = mConacepto * (mConceptos1.Item("DNOM").Total + mConceptos1.Item("DPEND").Total + isBISIESTO) * mTRABAJADOR1.SueldoDiario
            mConceptos1.Item("20A").Exento = 0
            ' Unlike concept 20, this amount is not added to PGR1 here.
            mConceptos1.Item("20A").Gravado = mConceptos1.Item("20A").Total


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Entry point for the vacation premium (21). A captured premium is Cap1 days times daily
    ''' salary times f_pvaca percent, or the amount in Cap2, and is then split into exempt and
    ''' taxable parts against the 15-day limit. An uncaptured premium is passed to a variant chosen
    ''' by company code and gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) '18/01/2021

        Try
            Dim mConceptos1 = mCONCEPTOS, mTRABAJADOR1 = mTRABAJADOR, mPERIODO1 = mPERIODO, mConceptosAnuales1 = mCONCEPTOSANUALES,
                mLIMITE As Double = 0
            ' Exempt limit is 15 daily UMA when the concept is flagged Exento_UMA, otherwise 15
            ' daily minimum wages. For example, a daily UMA of 100 gives 1500. IIf evaluates both
            ' branches before choosing one.
            mLIMITE = IIf(mConceptos1.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mConceptos1.Item("21").Capturado Then
                ' Nonzero Cap1 counts as true; Cap2 is tried next, and with both zero the premium
                ' is 0.
                If mConceptos1.Item("21").Cap1 Then
                    mConceptos1.Item("21").Total = mConceptos1.Item("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)
                ElseIf mConceptos1.Item("21").Cap2 Then
                    mConceptos1.Item("21").Total = mConceptos1.Item("21").Cap2
                Else
                    mConceptos1.Item("21").Total = 0
                End If

                mConceptos1.Item("EX21").Total = 0
                ' A zero Total skips the split, leaving EX21 at 0 and 21's Exento and Gravado
                ' unchanged.
                If mConceptos1.Item("21").Total Then

                    ' Under the limit the whole premium is exempt.
                    If mLIMITE > mConceptos1.Item("21").Total Then
                        mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                        mConceptos1.Item("PGR1").Total += (mConceptos1.Item("21").Total - mLIMITE)
                        mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                        mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                    Else
                        ' At or over the limit, exactly the limit is exempt and the rest is
                        ' taxable. For example, a total of 2000 with a limit of 1500 gives 1500
                        ' exempt and 500 taxable.
                        mConceptos1.Item("EX21").Total = mLIMITE
                        mConceptos1.Item("21").Exento = mLIMITE
                        mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                    End If

                End If
            Else
                ' Company "003" with category "C" always uses the anniversary rule. Other
                ' companies follow the global setting, and "003" with any other category gets no
                ' premium from this branch.
                If mTRABAJADOR1.ClaveCompania.Trim = "003" And mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR1, mPERIODO1, mConceptos1, mConceptosAnuales1)
                End If
                If mTRABAJADOR1.ClaveCompania.Trim <> "003" Then
                    ' Only the settings P, A and C are recognised; any other value leaves 21
                    ' untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mConceptos1, mConceptosAnuales1)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR1, mPERIODO1, mConceptos1, mConceptosAnuales1)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, mConceptos1, mConceptosAnuales1)
                    End If
                End If
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message())
        End Try

    End Function


    ''' <summary>
    ''' Proportional premium: a percentage of the vacation pay already computed in 20 and 20A.
    ''' Without capture it is f_pvaca percent of their sum. For example, (3000 + 200) * 25 / 100 =
    ''' 800. Captured values can instead give days (Cap1), an amount (Cap2) or a percentage (Cap3).
    ''' The exempt part is then limited by what remains of the yearly limit.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) '08/02/2021
        Try
            Dim mP_ACUMULADA As Double

            Dim mConceptos1 = mCONCEPTOS, mTRABAJADOR1 = mTRABAJADOR, mPERIODO1 = mPERIODO, mConceptosAnuales1 = mCONCEPTOSANUALES,
                mLIMITE As Double = 0
            mLIMITE = IIf(mConceptos1.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mConceptos1.Item("21").Capturado Then
                If mConceptos1.Item("21").Cap1 Then
                    mConceptos1.Item("21").Total = mConceptos1.Item("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)

                ElseIf mConceptos1.Item("21").Cap2 Then
                    mConceptos1.Item("21").Total = mConceptos1.Item("21").Cap2

                ElseIf mConceptos1.Item("21").Cap3 Then
                    mConceptos1.Item("21").Total = (mConceptos1.Item("20").Total + mConceptos1.Item("20A").Total) * (mConceptos1.Item("21").Cap3 / 100)
                Else
                    mConceptos1.Item("21").Total = 0
                End If
            Else
                ' Reads totals that the 20 and 20A methods must already have set in this
                ' calculation.
                mConceptos1.Item("21").Total = (mConceptos1.Item("20").Total + mConceptos1.Item("20A").Total) * (mTRABAJADOR1.f_pvaca / 100)
                ' Records the combined day count from 20 and 20A as 21's Cap1.
                mConceptos1.Item("21").Cap1 = mConceptos1.Item("20").Cap1 + mConceptos1.Item("20A").Cap1
            End If
            ' With an annual collection, the limit is shared across the year, so only what EX21
            ' has not yet used this year can be exempt.
            If mCONCEPTOSANUALES IsNot Nothing Then
                Dim mCONCEPTO = mConceptosAnuales1.Item("EX21")
                ' In the first period of the year the full limit is available, whatever the stored
                ' annual accumulation.
                If mPERIODO1.IsAnioInicio Then
                    mP_ACUMULADA = mLIMITE

                ElseIf mLIMITE.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                    mP_ACUMULADA = 0

                Else
                    ' For example, a limit of 1500 with 900 already accumulated leaves 600.
                    mP_ACUMULADA = mLIMITE - mCONCEPTO.AcumuladoAnual
                End If

                ' Accumulations above the limit would give negative room, which is clamped to 0.
                If mP_ACUMULADA < 0 Then mP_ACUMULADA = 0
                ' Room larger than the premium exempts it all. Positive room up to the premium
                ' exempts just the room, so a total of 800 with 600 of room gives 600 exempt and
                ' 200 taxable. Zero room makes it all taxable.
                If mP_ACUMULADA > mConceptos1.Item("21").Total Then
                    mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                    mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                ElseIf mP_ACUMULADA > 0 Then
                    mConceptos1.Item("EX21").Total = mP_ACUMULADA
                    mConceptos1.Item("21").Exento = mP_ACUMULADA
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                Else
                    mConceptos1.Item("EX21").Total = 0
                    mConceptos1.Item("21").Exento = 0
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                End If
            Else

                ' Without an annual collection, the limit applies to this period alone.
                If mLIMITE > mConceptos1.Item("21").Total Then
                    mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                    mConceptos1.Item("PGR1").Total += (mConceptos1.Item("21").Total - mLIMITE)
                    mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                Else
                    mConceptos1.Item("EX21").Total = mLIMITE
                    mConceptos1.Item("21").Exento = mLIMITE
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                End If

            End If

            ' EXEN accumulates with +=, so running this method twice in one calculation adds EX21
            ' twice.
            mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX21").Total

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Anniversary premium: paid once, in the period or month that contains the worker's
    ''' anniversary in the current fiscal year. The amount is f_vaca days times daily salary times
    ''' f_pvaca percent. For example, 12 days at 500 with 25% gives 1500. The exempt split follows
    ''' the same yearly room logic as the proportional variant. Company "003" with category "S" is
    ''' sent to the proportional rule instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) '01/02/2021

        Try
            Dim mDIAS As Integer = 0, mFactor = 0, mP_ACUMULADA As Double, mLIMITE As Double
            Dim mConceptos1 = mCONCEPTOS, mTRABAJADOR1 = mTRABAJADOR, mPERIODO1 = mPERIODO, mConceptosAnuales1 = mCONCEPTOSANUALES, mConcepto As CLS_CONCEPTO,
                mANTIGUEDAD As Date

            ' CategoriaFactor is compared here without Trim, unlike in the caller.
            If mTRABAJADOR1.ClaveCompania.Trim = "003" And mTRABAJADOR1.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mConceptos1, mConceptosAnuales1)
            Else
                mLIMITE = IIf(mConceptos1.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' An unset FechaIngreso (the default Date) falls back to FechaAlta.
                mANTIGUEDAD = IIf(mTRABAJADOR1.FechaIngreso = Nothing, mTRABAJADOR1.FechaAlta, mTRABAJADOR1.FechaIngreso)

                ' A 29 February start date becomes 28 February in non-leap periods, so the
                ' anniversary string below stays a valid date.
                If mPERIODO1.IsBisiesto = False And mANTIGUEDAD.Day.ToString = "29" And mANTIGUEDAD.Month.ToString = "2" Then mANTIGUEDAD = mANTIGUEDAD.AddDays(-1)

                ' Builds a day/month/year string that CDate parses with the current culture, so
                ' the parse assumes a day-first date format. The same applies to the window dates
                ' below.
                Dim ANIVERSARIO As String = mANTIGUEDAD.Day.ToString & "/" & mANTIGUEDAD.Month.ToString & "/" & mPERIODO1.Ejercicio.ToString.Trim
                Dim DT_INI As Date
                Dim DT_FIN As Date
                Dim pagoEnPeriodo As Boolean = False


                ' PA uses the period's own dates and pays in every period. With a setting other
                ' than PA, IM or FM, pagoEnPeriodo stays False and nothing is paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    DT_INI = mPERIODO1.FechaInicial
                    DT_FIN = mPERIODO1.FechaFinal
                    pagoEnPeriodo = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' IM and FM use the whole accumulation month, from day 1 to Dias_Mes. Payment
                    ' happens only in the month's first period (IM) or last period (FM).
                    DT_INI = "1" & "/" & mPERIODO1.MesAcumula & "/" & mPERIODO1.Ejercicio
                    DT_FIN = mPERIODO1.Dias_Mes & "/" & mPERIODO1.MesAcumula & "/" & mPERIODO1.Ejercicio
                    If mPERIODO1.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then pagoEnPeriodo = True
                    If mPERIODO1.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then pagoEnPeriodo = True
                End If
                mFactor = mTRABAJADOR1.f_vaca
                mDIAS = mTRABAJADOR1.f_pvaca

                ' Requires a seniority date before the window and an anniversary inside it. For
                ' example, a start date of 10/03/2019 with a PA period of 01/03/2024 to 15/03/2024
                ' gives an anniversary of 10/03/2024, so the premium is paid.
                If pagoEnPeriodo = True And mANTIGUEDAD < DT_INI And DT_INI <= CDate(ANIVERSARIO) And DT_FIN >= CDate(ANIVERSARIO) Then
                    Dim mANT As Double = Decimal.Truncate(DateDiff(DateInterval.Day, mANTIGUEDAD, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                    mConceptos1("21").Total = mFactor * mTRABAJADOR1.SueldoDiario * (mDIAS / 100)

                    ' Cap1 keeps the vacation days used.
                    mConceptos1("21").Cap1 = mFactor
                    '13/02/2024 
                    If mTRABAJADOR1.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 holds the premium per day (Total / 365), and
                        ' Total becomes Cap3 times the day count computed on the next line.
                        mConceptos1("21").Cap3 = mConceptos1("21").Total / 365
                        Dim mDiasAntiguedad As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mANTIGUEDAD.Day.ToString + "/" + mANTIGUEDAD.Month.ToString + "/" & mPERIODO1.Ejercicio.ToString.Trim)) And (mPERIODO.FechaFinal >= CDate(mANTIGUEDAD.Day.ToString + "/" + mANTIGUEDAD.Month.ToString + "/" & mPERIODO1.Ejercicio.ToString.Trim))
                        mConceptos1("21").Total = mConceptos1("21").Cap3 * mDiasAntiguedad
                    End If

                    ' Same yearly-room split as the proportional variant.
                    If mConceptosAnuales1 IsNot Nothing Then
                        mConcepto = mConceptosAnuales1.Item("EX21")
                        If mPERIODO1.IsAnioInicio Then
                            mP_ACUMULADA = mLIMITE
                        ElseIf mLIMITE.ToString.Trim = mConcepto.AcumuladoAnual.ToString.Trim Then
                            mP_ACUMULADA = 0
                        Else
                            mP_ACUMULADA = mLIMITE - mConcepto.AcumuladoAnual
                        End If
                        If mP_ACUMULADA < 0 Then mP_ACUMULADA = 0
                        If mP_ACUMULADA > mConceptos1.Item("21").Total Then
                            mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                            mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                            mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                        ElseIf mP_ACUMULADA > 0 Then
                            mConceptos1.Item("EX21").Total = mP_ACUMULADA
                            mConceptos1.Item("21").Exento = mP_ACUMULADA
                            mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                        ElseIf mP_ACUMULADA = 0 Then
                            mConceptos1.Item("EX21").Total = 0
                            mConceptos1.Item("21").Exento = 0
                            mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                        End If
                    Else
                        ' Without an annual collection, a premium at or over the limit has the
                        ' limit exempt and its excess added to PGR1. For example, 2000 against
                        ' 1500 adds 500.
                        If mLIMITE <= mConceptos1.Item("21").Total Then
                            mConceptos1.Item("EX21").Total = mLIMITE
                            mConceptos1.Item("PGR1").Total += (mConceptos1.Item("21").Total - mLIMITE)
                            mConceptos1.Item("21").Exento = mLIMITE
                            mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                        Else
                            mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                            mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                            mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when no premium was paid, adding whatever EX21 currently holds.
                mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX21").Total
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message())
        End Try

    End Function


    ''' <summary>
    ''' Captured premium: with Cap1 days, Cap2 is overwritten with f_pvaca and the total is days
    ''' times daily salary times that percent; otherwise the total is the amount in Cap3. Without
    ''' capture, 21's Total is left as it was. The exempt split uses yearly room like the other
    ''' variants, except that there is no equality shortcut.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) '25/05/2021
        Try
            Dim mP_ACUMULADA As Double

            Dim mConceptos1 = mCONCEPTOS, mTRABAJADOR1 = mTRABAJADOR, mPERIODO1 = mPERIODO, mConceptosAnuales1 = mCONCEPTOSANUALES,
                mLIMITE As Double = 0
            mLIMITE = IIf(mConceptos1.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mConceptos1.Item("21").Capturado Then
                If mConceptos1.Item("21").Cap1 Then
                    mConceptos1.Item("21").Cap2 = mTRABAJADOR1.f_pvaca
                    mConceptos1.Item("21").Total = mConceptos1.Item("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mConceptos1.Item("21").Cap2 / 100)
                Else
                    mConceptos1.Item("21").Total = mConceptos1.Item("21").Cap3
                End If
            End If

            If mCONCEPTOSANUALES IsNot Nothing Then
                Dim mCONCEPTO = mConceptosAnuales1.Item("EX21")
                If mPERIODO1.IsAnioInicio Then
                    mP_ACUMULADA = mLIMITE
                Else
                    ' Room can come out negative here; the next line clamps it to 0.
                    mP_ACUMULADA = mLIMITE - mCONCEPTO.AcumuladoAnual
                End If

                If mP_ACUMULADA < 0 Then mP_ACUMULADA = 0
                If mP_ACUMULADA > mConceptos1.Item("21").Total Then
                    mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                    mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                ElseIf mP_ACUMULADA > 0 Then
                    mConceptos1.Item("EX21").Total = mP_ACUMULADA
                    mConceptos1.Item("21").Exento = mP_ACUMULADA
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                Else
                    mConceptos1.Item("EX21").Total = 0
                    mConceptos1.Item("21").Exento = 0
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                End If
            Else
                ' Without an annual collection, the limit applies to this period alone, as in the
                ' other variants.
                If mLIMITE > mConceptos1.Item("21").Total Then
                    mConceptos1.Item("EX21").Total = mConceptos1.Item("21").Total
                    mConceptos1.Item("PGR1").Total += (mConceptos1.Item("21").Total - mLIMITE)
                    mConceptos1.Item("21").Exento = mConceptos1.Item("21").Total
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                Else
                    mConceptos1.Item("EX21").Total = mLIMITE
                    mConceptos1.Item("21").Exento = mLIMITE
                    mConceptos1.Item("21").Gravado = mConceptos1.Item("21").Total - mConceptos1.Item("21").Exento
                End If
            End If
            ' Adds EX21 to EXEN, as the other variants do.
            mConceptos1.Item("EXEN").Total += mConceptos1.Item("EX21").Total
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Prior-year vacation premium (21A): takes the captured Cap1 as the amount, or keeps the
    ''' existing Total if nothing was captured. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '22/04/2021

        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1.Item("21A").Capturado Then
                mConceptos1.Item("21A").Total = mConceptos1.Item("21A").Cap1
            End If
            mConceptos1.Item("PGR1").Total += mConceptos1.Item("21A").Total
            mConceptos1.Item("21A").Exento = 0
            mConceptos1.Item("21A").Gravado = mConceptos1.Item("21A").Total - mConceptos1.Item("21A").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Productivity award (22): takes the first nonzero of Cap1, Cap2 and Cap3 without checking
    ''' Capturado. With all three zero, the previous Total is kept. It is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '25/05/2021
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1.Item("22").Cap1 Then
                mConceptos1.Item("22").Total = mConceptos1.Item("22").Cap1
            ElseIf mConceptos1.Item("22").Cap2 Then
                mConceptos1.Item("22").Total = mConceptos1.Item("22").Cap2
            ElseIf mConceptos1.Item("22").Cap3 Then
                mConceptos1.Item("22").Total = mConceptos1.Item("22").Cap3
            End If

            mConceptos1.Item("PGR1").Total += +mConceptos1.Item("22").Total
            mConceptos1.Item("22").Exento = 0
            mConceptos1.Item("22").Gravado = mConceptos1.Item("22").Total - mConceptos1.Item("22").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Gratification (23): the captured Cap1, or the existing Total if nothing was captured. It is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '22/04/2021
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1.Item("23").Capturado Then
                mConceptos1.Item("23").Total = mConceptos1.Item("23").Cap1
            End If
            mConceptos1.Item("PGR1").Total += mConceptos1.Item("23").Total
            mConceptos1.Item("23").Exento = 0
            mConceptos1.Item("23").Gravado = mConceptos1.Item("23").Total - mConceptos1.Item("23").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Over-payment discount (24): the captured Cap1 is stored negated, so 300 becomes -300. It is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '22/04/2021
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1.Item("24").Capturado Then
                mConceptos1.Item("24").Total = mConceptos1.Item("24").Cap1 * -1
            End If
            mConceptos1.Item("24").Exento = 0
            mConceptos1.Item("24").Gravado = mConceptos1.Item("24").Total - mConceptos1.Item("24").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Incentive (25): the first nonzero of Cap1, Cap2 and Cap3, with the previous Total kept when
    ''' all three are zero. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '18/01/2021
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1.Item("25").Cap1 Then
                mConceptos1.Item("25").Total = mConceptos1.Item("25").Cap1
            ElseIf mConceptos1.Item("25").Cap2 Then
                mConceptos1.Item("25").Total = mConceptos1.Item("25").Cap2
            ElseIf mConceptos1.Item("25").Cap3 Then
                mConceptos1.Item("25").Total = mConceptos1.Item("25").Cap3
            End If
            mConceptos1.Item("PGR1").Total += mConceptos1.Item("25").Total
            mConceptos1.Item("25").Exento = 0
            mConceptos1.Item("25").Gravado = mConceptos1.Item("25").Total - mConceptos1.Item("25").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Rent aid (27): prorates a captured amount (Cap1) by the worker's payroll days. The divisor
    ''' is 30 for company "008", 15 for category "C", and otherwise the number of days in the
    ''' period's start month. For example, 3000 over a 31-day month with 15 payroll days gives 3000
    ''' / 31 * 15 = 1451.61. The amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mConceptos1 = mCONCEPTOS, mPeriodo1 = mPERIODO, mTrabajador1 = mTRABAJADOR, mDiasNomina As Double
            Dim mDias As Integer = DateTime.DaysInMonth(VB.Year(mPeriodo1.FechaInicial), VB.Month(mPeriodo1.FechaInicial))

            ' Payroll days are the valid, vacation, SEPD and pending days added together.
            mDiasNomina = mConceptos1.Item("DVIG").Total + mConceptos1.Item("DVAC").Total + mConceptos1.Item("SEPD").Total + mConceptos1.Item("DPEND").Total
            ' The three absence counters are summed first and then subtracted as one amount.
            mDiasNomina -= mConceptos1.Item("DIASF").Total + mConceptos1.Item("DIASP").Total + mConceptos1.Item("DIASS").Total

            ' Without capture, 27 keeps its existing Total, which is still added to PGR1.
            If mConceptos1.Item("27").Capturado Then
                If mTrabajador1.ClaveCompania.Trim = "008" Then
                    mConceptos1.Item("27").Total = (mConceptos1.Item("27").Cap1 / 30) * mDiasNomina

                ElseIf mTrabajador1.CategoriaFactor.Trim = "C" Then
                    mConceptos1.Item("27").Total = (mConceptos1.Item("27").Cap1 / 15) * mDiasNomina
                Else
                    mConceptos1.Item("27").Total = (mConceptos1.Item("27").Cap1 / mDias) * mDiasNomina
                End If
            End If
            mConceptos1.Item("PGR1").Total += mConceptos1.Item("27").Total
            mConceptos1.Item("27").Exento = 0
            mConceptos1.Item("27").Gravado = mConceptos1.Item("27").Total - mConceptos1.Item("27").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message())
        End Try

    End Function


End Class
