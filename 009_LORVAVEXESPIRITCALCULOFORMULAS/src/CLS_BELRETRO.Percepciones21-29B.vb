' Computes payroll perception concepts 21 through 29B for one worker and period, as part of
' CLS_BELRETRO. These cover the vacation premium in its proportional, anniversary and captured
' forms, plus a set of bonuses, allowances and other payments. Every routine reads and writes
' entries of the shared concept collection by code, setting Total, Exento and Gravado and adding
' amounts into the PGR1 and EXEN accumulators, so callers must run them after the concepts they
' read, such as 20 and 20A, are filled. The vacation premium routines cap the exempt part at 15
' daily UMA or minimum wages, and track the yearly balance through the EX21 entry of the annual
' collection when one is passed. No routine assigns a return value; an exception is shown in a
' message box and the routine stops at that point.
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.LOGICA

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prices the vacation premium (concept 21) from captured values or from the vacation pay in
    ''' concepts 20 and 20A, then splits it into exempt and taxable parts against the 15-day ceiling
    ''' and records the exempt part in EX21.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            Dim mT = mTRABAJADOR
            Dim mP = mPERIODO
            Dim mCA = mCONCEPTOSANUALES
            Dim mEX21A As CLS_CONCEPTO

            Dim mExentoAnual As Double
            ' The ceiling is 15 days of UMA_Diario when the concept is flagged Exento_UMA,
            ' otherwise 15 days of SalarioMinimoDf; with UMA_Diario = 100 it is 1,500.
            Dim mExento21_Limite As Double = IIf(mC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' Captured fields are tried in order: Cap1 as days priced at the daily salary and
            ' f_pvaca percent, Cap2 as a fixed amount, Cap3 as a percent of concepts 20 plus 20A;
            ' the first nonzero one wins, and none gives a Total of 0.
            If mC("21").Capturado Then
                If mC("21").Cap1 Then
                    mC("21").Total = mC("21").Cap1 * mT.SueldoDiario * (mT.f_pvaca / 100)
                ElseIf mC("21").Cap2 Then
                    mC("21").Total = mC("21").Cap2
                ElseIf mC("21").Cap3 Then
                    mC("21").Total = (mC("20").Total + mC("20A").Total) * (mC("21").Cap3 / 100)
                Else
                    mC("21").Total = 0
                End If
            Else
                ' Without capture the premium is f_pvaca percent of the vacation pay already in 20
                ' and 20A, e.g. (4,000 + 0) × 25 / 100 = 1,000, and Cap1 keeps the sum of their
                ' day counts.
                mC("21").Total = (mC("20").Total + mC("20A").Total) * (mT.f_pvaca / 100)
                mC("21").Cap1 = mC("20").Cap1 + mC("20A").Cap1
            End If

            ' With an annual collection, the exemption left for this period is the ceiling minus
            ' what EX21 has accumulated this year, reset to the full ceiling in the first period
            ' of the year.
            If Not mCA Is Nothing Then
                mEX21A = mCA("EX21")
                If mP.IsAnioInicio Then
                    mExentoAnual = mExento21_Limite
                Else
                    ' The ceiling and the accumulated amount are compared as text; when they print
                    ' the same, the allowance is treated as used up.
                    If mExento21_Limite.ToString = mEX21A.AcumuladoAnual.ToString Then
                        mExentoAnual = 0
                    Else
                        mExentoAnual = mExento21_Limite - mEX21A.AcumuladoAnual
                    End If
                End If
                If mExentoAnual < 0 Then mExentoAnual = 0
                ' Example: ceiling 1,500 and accumulated 600 leave 900; a Total of 2,000 gives
                ' EX21 and Exento of 900, adds 1,100 to PGR1 and a Gravado of 1,100, while a Total
                ' of 500 would be fully exempt.
                If mExentoAnual > mC("21").Total Then ' TOTAL MENOR AL EXENTO
                    mC("EX21").Total = mC("21").Total
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                ElseIf mExentoAnual > 0 Then ' TOTAL MAYOR AL EXENTO
                    mC("EX21").Total = mExentoAnual
                    mC("PGR1").Total += mC("21").Total - mExentoAnual
                    mC("21").Exento = mExentoAnual
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else ' TOTAL MAYOR AL EXENTO AGOTADO
                    ' When no allowance remains, a token 0.01 is recorded as exempt instead of
                    ' zero, and the rest of Total is taxable.
                    mC("EX21").Total = 0.01
                    mC("21").Exento = 0.01
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            Else
                ' Without an annual collection each call gets the full ceiling, and a positive
                ' Total below it is fully exempt.
                If mExento21_Limite > mC("21").Total And mC("21").Total > 0 Then
                    mC("EX21").Total = mC("21").Total
                    mC("PGR1").Total += mC("21").Total - mExento21_Limite
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else
                    ' A Total at or above the ceiling is exempt up to the ceiling; a zero or
                    ' negative Total leaves EX21 at 0.
                    mC("EX21").Total = If(mC("21").Total > 0, mExento21_Limite, 0)
                    mC("21").Exento = mC("EX21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            End If
            ' EXEN is a running sum, so calling this routine twice in one calculation counts the
            ' exemption twice.
            mC("EXEN").Total += mC("EX21").Total
        Catch ex As Exception
            ' The error is shown and not rethrown, so the concepts keep whatever was assigned
            ' before the failure.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation premium only in the period whose window holds the worker's hiring
    ''' anniversary. Workers of company 003 with category S get the proportional calculation
    ''' instead.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            Dim mT = mTRABAJADOR
            Dim mP = mPERIODO
            Dim mCA = mCONCEPTOSANUALES
            Dim mEX21 As CLS_CONCEPTO
            Dim mfechaalta As Date
            Dim mVD As Integer = 0
            Dim mPERVAC As Integer = 0
            Dim mExentoAnual, mExento21_Limite As Double
            Dim mficulvac As String
            Dim fech_ini, fech_fin As Date
            Dim mvac_prop As Boolean = False
            If mT.ClaveCompania.Trim = "003" And mT.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mT, mP, mC, mCA)
            Else
                mExento21_Limite = IIf(mC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' The anniversary comes from FechaIngreso, falling back to FechaAlta when the
                ' former is unset.
                mfechaalta = IIf(mT.FechaIngreso = Nothing, mT.FechaAlta, mT.FechaIngreso)
                ' A 29 February hiring date becomes 28 February when the period is not in a leap
                ' year, so the anniversary text built below still parses as a date.
                If mP.IsBisiesto = False And mfechaalta.Day.ToString = "29" And mfechaalta.Month.ToString = "2" Then
                    mfechaalta = mfechaalta.AddDays(-1)
                End If
                ' Anniversary in the fiscal year, built as day/month/year text and later parsed
                ' with CDate under the current culture settings.
                mficulvac = mfechaalta.Day.ToString & "/" & mfechaalta.Month.ToString & "/" & mP.Ejercicio.ToString.Trim

                ' Frequency PA uses the period's own dates as the window and always allows
                ' payment.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fech_ini = mP.FechaInicial
                    fech_fin = mP.FechaFinal
                    mvac_prop = True
                End If
                ' IM and FM use the whole accumulation month, from day 1 to Dias_Mes, as the
                ' window. IM allows payment only in the month's first period and FM only in its
                ' last; any other frequency leaves mvac_prop False, so nothing is paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    fech_ini = CDate("1/" & mP.MesAcumula & "/" & mP.Ejercicio)
                    fech_fin = CDate(mP.Dias_Mes & "/" & mP.MesAcumula & "/" & mP.Ejercicio)
                    If mP.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        mvac_prop = True
                    End If
                    If mP.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mvac_prop = True
                    End If
                End If
                mVD = mT.f_vaca
                mPERVAC = mT.f_pvaca
                ' Payment needs a hiring date before the window start, so nothing is paid in the
                ' hiring window itself, and an anniversary inside the window; e.g. hired 15/3/2018
                ' with a window of 1/3/2024 to 31/3/2024 qualifies.
                If mvac_prop = True And mfechaalta < fech_ini And CDate(mficulvac) >= fech_ini And CDate(mficulvac) <= fech_fin Then
                    Dim xmes_ant As Double = Decimal.Truncate(DateDiff(DateInterval.Day, mfechaalta, mP.FechaInicial.AddMonths(-2)) / 365)
                    ' The premium is f_vaca days × daily salary × f_pvaca percent, e.g. 12 × 500 ×
                    ' 25 / 100 = 1,500, and Cap1 records the days.
                    mC("21").Total = mVD * mT.SueldoDiario * (mPERVAC / 100)
                    mC("21").Cap1 = mVD
                    If Not mCA Is Nothing Then
                        mEX21 = mCA("EX21")
                        If mP.IsAnioInicio Then
                            mExentoAnual = mExento21_Limite
                        Else
                            If mExento21_Limite.ToString.Trim = mEX21.AcumuladoAnual.ToString.Trim Then
                                mExentoAnual = 0
                            Else
                                mExentoAnual = mExento21_Limite - mEX21.AcumuladoAnual
                            End If
                        End If
                        If mExentoAnual < 0 Then mExentoAnual = 0
                        ' Same exempt split as the proportional routine, but here the taxable
                        ' excess is not added to PGR1.
                        If mExentoAnual > mC("21").Total Then ' TOTAL MENOR AL EXENTO
                            mC("EX21").Total = mC("21").Total
                            mC("21").Exento = mC("21").Total
                            mC("21").Gravado = mC("21").Total - mC("21").Exento
                        ElseIf mExentoAnual > 0 Then ' TOTAL MAYOR AL EXENTO
                            mC("EX21").Total = mExentoAnual
                            mC("21").Exento = mExentoAnual
                            mC("21").Gravado = mC("21").Total - mC("21").Exento
                        ElseIf mExentoAnual = 0 Then ' TOTAL MAYOR AL EXENTO AGOTADO
                            mC("EX21").Total = 0.01
                            mC("21").Exento = 0.01
                            mC("21").Gravado = mC("21").Total - mC("21").Exento
                        End If
                    Else
                        If mExento21_Limite > mC("21").Total And mC("21").Total > 0 Then
                            mC("EX21").Total = mC("21").Total
                            mC("21").Exento = mC("21").Total
                            mC("21").Gravado = mC("21").Total - mC("21").Exento
                        Else
                            ' A Total at or above the ceiling, or one that is not positive,
                            ' records the full ceiling as exempt.
                            mC("EX21").Total = mExento21_Limite
                            mC("21").Exento = mExento21_Limite
                            mC("21").Gravado = mC("21").Total - mC("21").Exento
                        End If
                    End If
                End If
                ' Runs on every call outside company 003 category S, adding whatever EX21 holds
                ' even when no premium was paid this period.
                mC("EXEN").Total += mC("EX21").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the vacation premium from captured data: Cap1 as days priced at the daily salary and
    ''' f_pvaca percent, otherwise Cap3 as an amount. When Cap1 is used, Cap2 is overwritten with
    ''' the percent applied.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            Dim mT = mTRABAJADOR
            Dim mP = mPERIODO
            Dim mCA = mCONCEPTOSANUALES
            Dim mEX21 As CLS_CONCEPTO
            Dim mExento21_Limite As Double = IIf(mC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mExentoAnual As Double

            ' A nonzero Cap3 triggers the calculation even when Capturado is False; with neither,
            ' the existing Total is kept.
            If mC("21").Capturado Or mC("21").Cap3 <> 0 Then
                If mC("21").Cap1 <> 0 Then
                    mC("21").Total = mC("21").Cap1 * mT.SueldoDiario * (mT.f_pvaca / 100)
                    mC("21").Cap2 = mT.f_pvaca
                Else
                    mC("21").Total = mC("21").Cap3
                End If
            End If

            If Not mCA Is Nothing Then
                mEX21 = mCA("EX21")
                If mP.IsAnioInicio Then
                    mExentoAnual = mExento21_Limite
                Else
                    ' Unlike the other two routines there is no text comparison and no 0.01 token,
                    ' so a used-up allowance gives 0 exempt and the whole Total goes to PGR1.
                    mExentoAnual = mExento21_Limite - mEX21.AcumuladoAnual
                End If
                If mExentoAnual < 0 Then mExentoAnual = 0
                If mExentoAnual > mC("21").Total Then ' TOTAL MENOR AL EXENTO
                    mC("EX21").Total = mC("21").Total
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else ' TOTAL MAYOR AL EXENTO
                    mC("EX21").Total = mExentoAnual
                    mC("PGR1").Total += mC("21").Total - mExentoAnual
                    mC("21").Exento = mExentoAnual
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            Else
                If mExento21_Limite > mC("21").Total And mC("21").Total > 0 Then
                    mC("EX21").Total = mC("21").Total
                    mC("PGR1").Total += mC("21").Total - mExento21_Limite
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else
                    mC("EX21").Total = mExento21_Limite
                    mC("21").Exento = mExento21_Limite
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            End If

            mC("EXEN").Total += mC("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year vacation premium (21A) uses the captured Cap1 amount, is fully taxable and is
    ''' added to PGR1. Without capture, the Total already in the collection is kept and still added.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("21A").Capturado Then
                mC("21A").Total = mC("21A").Cap1
            End If
            mC("PGR1").Total += mC("21A").Total
            mC("21A").Exento = 0
            mC("21A").Gravado = mC("21A").Total - mC("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award (22) takes the first nonzero of Cap1, Cap2 and Cap3 as its Total; if all
    ''' three are zero, Total stays as it was. The amount is fully taxable.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("22").Cap1 <> 0 Then
                mC("22").Total = mC("22").Cap1
            ElseIf mC("22").Cap2 <> 0 Then
                mC("22").Total = mC("22").Cap2
            ElseIf mC("22").Cap3 <> 0 Then
                mC("22").Total = mC("22").Cap3
            End If
            mC("PGR1").Total += mC("22").Total
            mC("22").Exento = 0
            mC("22").Gravado = mC("22").Total - mC("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 23 takes the captured Cap1 amount, which is fully taxable and added to PGR1.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("23").Capturado Then
                mC("23").Total = mC("23").Cap1
            End If
            mC("PGR1").Total += mC("23").Total
            mC("23").Exento = 0
            mC("23").Gravado = mC("23").Total - mC("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24 follows the same first-nonzero capture rule as concept 22 and is fully taxable.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("24").Cap1 <> 0 Then
                mC("24").Total = mC("24").Cap1
            ElseIf mC("24").Cap2 <> 0 Then
                mC("24").Total = mC("24").Cap2
            ElseIf mC("24").Cap3 <> 0 Then
                mC("24").Total = mC("24").Cap3
            End If
            mC("PGR1").Total += mC("24").Total
            mC("24").Exento = 0
            mC("24").Gravado = mC("24").Total - mC("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 25 follows the same first-nonzero capture rule as concept 22 and is fully taxable.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("25").Cap1 <> 0 Then
                mC("25").Total = mC("25").Cap1
            ElseIf mC("25").Cap2 <> 0 Then
                mC("25").Total = mC("25").Cap2
            ElseIf mC("25").Cap3 <> 0 Then
                mC("25").Total = mC("25").Cap3
            End If
            mC("PGR1").Total += mC("25").Total
            mC("25").Exento = 0
            mC("25").Gravado = mC("25").Total - mC("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rent help (27) is prorated by days. The captured Cap1 is divided by 30 for company 008, by
    ''' 15 for category C workers, and otherwise by the number of days in the month of the period's
    ''' start, then multiplied by the days counted.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            Dim mP = mPERIODO
            Dim mT = mTRABAJADOR
            Dim mA As Double
            Dim mDIAS_MES As Integer = Date.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            ' Days counted are DVIG, DVAC, SEPD and DPEND less absences and leave with and without
            ' pay; e.g. 30 − 2 = 28 days of a 3,000 amount over 30 gives 2,800.
            mA = mC("DVIG").Total + mC("DVAC").Total + mC("SEPD").Total + mC("DPEND").Total
            mA -= mC("DIASF").Total + mC("DIASP").Total + mC("DIASS").Total '...menor cantidad de faltas,permiso con y sin goce
            If mC("27").Capturado Then
                ' The company check comes first, so a company 008 worker in category C still
                ' divides by 30.
                If mT.ClaveCompania.Trim = "008" Then
                    mC("27").Total = (mC("27").Cap1 / 30) * mA
                ElseIf mT.CategoriaFactor.Trim = "C" Then
                    mC("27").Total = (mC("27").Cap1 / 15) * mA
                Else
                    mC("27").Total = (mC("27").Cap1 / mDIAS_MES) * mA
                End If

            End If
            ' Without capture, the Total already in concept 27 is kept and still added to PGR1.
            mC("PGR1").Total += mC("27").Total
            mC("27").Exento = 0
            mC("27").Gravado = mC("27").Total - mC("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 27B takes the captured Cap1 amount, fully taxable; without capture it keeps the
    ''' existing Total and still adds it to PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("27B").Capturado Then
                mC("27B").Total = mC("27B").Cap1
            End If
            mC("PGR1").Total += mC("27B").Total
            mC("27B").Exento = 0
            mC("27B").Gravado = mC("27B").Total - mC("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            ' Resetting Total first means an uncaptured 27D contributes 0, unlike 27B, which keeps
            ' its previous value.
            mC("27D").Total = 0
            If mC("27D").Capturado Then
                mC("27D").Total = mC("27D").Cap1
            End If
            mC("PGR1").Total += mC("27D").Total
            mC("27D").Exento = 0
            mC("27D").Gravado = mC("27D").Total - mC("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 27E follows the same reset-then-capture pattern, is fully taxable and is added to
    ''' PGR1.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            mC("27E").Total = 0
            If mC("27E").Capturado Then
                mC("27E").Total = mC("27E").Cap1
            End If
            mC("PGR1").Total += mC("27E").Total
            mC("27E").Exento = 0
            mC("27E").Gravado = mC("27E").Total - mC("27E").Exento
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 28 follows the same reset-then-capture pattern, is fully taxable and is added to
    ''' PGR1.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            mC("28").Total = 0
            If mC("28").Capturado Then
                mC("28").Total = mC("28").Cap1
            End If
            mC("PGR1").Total += mC("28").Total
            mC("28").Exento = 0
            mC("28").Gravado = mC("28").Total - mC("28").Exento
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 29 is reset and then filled from the captured Cap1 amount, fully taxable, but it is
    ''' not added to PGR1.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            mC("29").Total = 0
            If mC("29").Capturado Then
                mC("29").Total = mC("29").Cap1
            End If
            mC("29").Exento = 0
            mC("29").Gravado = mC("29").Total - mC("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 29B follows the same reset-then-capture pattern and is added to PGR1.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            mC("29B").Total = 0
            If mC("29B").Capturado Then
                mC("29B").Total = mC("29B").Cap1
            End If
            mC("PGR1").Total += mC("29B").Total
            mC("29B").Exento = 0
            mC("29B").Gravado = mC("29B").Total - mC("29B").Exento
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept 29, choosing the first nonzero of Cap1, Cap2 and Cap3 instead of testing
    ''' Capturado, and adds the result to PGR1. Without any capture, the existing Total is kept and
    ''' added.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC = mCONCEPTOS
            If mC("29").Cap1 <> 0 Then
                mC("29").Total = mC("29").Cap1
            ElseIf mC("29").Cap2 <> 0 Then
                mC("29").Total = mC("29").Cap2
            ElseIf mC("29").Cap3 <> 0 Then
                mC("29").Total = mC("29").Cap3
            End If
            mC("PGR1").Total += mC("29").Total
            mC("29").Exento = 0
            mC("29").Gravado = mC("29").Total - mC("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

End Class
