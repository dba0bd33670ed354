' Computes pay concepts "19" through "30" for one worker and one period. Each function reads the
' inputs on an entry of the concept collection (Capturado, Cap1, Cap2, Cap3) and writes Total,
' Exento and Gravado back into that same entry. Companion entries such as "EX19", "EX21", "EX28I",
' "EX30", "EXEN", "PGR1" and "PGR2" are updated in the same pass. Exempt ceilings are built from
' gPARAMS02, using UMA_Diario or SalarioMinimoDf as chosen by the entry's Exento_UMA flag, and for
' "21" and "30" they are reduced by the yearly exempt amount already accumulated in the annual
' collection. Because all functions share the mutable collection, a result can depend on what
' earlier calls wrote, for example "20" reading "DVAC" and the proportional "21" reading "20" and
' "20A". Each function catches its own exceptions and shows them in a message box, so the caller
' carries on with whatever values were written before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Concept "19" is priced as units × SueldoDiario × PrimaDominical, and the exempt part is
    ''' capped at the chosen daily minimum times the same unit count. Example: Cap2 = 2,
    ''' SueldoDiario = 300, PrimaDominical = 0.25 and a daily minimum of 100 give Total = 150
    ''' against a cap of 200, so all 150 is exempt and Gravado is 0.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When every input is zero and the entry is not captured, nothing is written
                    ' and the entries keep their previous values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        Dim lMontoMinimo As Double
                        ' A Double used as a condition is True when nonzero, so a nonzero Cap2
                        ' takes precedence and Cap1 is never looked at.
                        If .Item("19").Cap2 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * ESPIRIT.MOD_GLOBAL.gPARAMS02.PrimaDominical
                            lMontoMinimo = IIf(.Item("19").Exento_UMA = True, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > lMontoMinimo * .Item("19").Cap2 Then
                                .Item("EX19").Total = lMontoMinimo * .Item("19").Cap2
                                .Item("19").Exento = lMontoMinimo * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' Only the Cap1 path applies the exclusion lists and the rest-day check;
                        ' the Cap2 path pays regardless of them.
                        ElseIf .Item("19").Cap1 Then
                            ' Each exclusion parameter is searched for the key wrapped in commas,
                            ' so a list such as ",A,B," matches "A" only when it carries a comma
                            ' before its first entry and after its last. A match clears Capturado
                            ' and jumps past the calculation, leaving Total, Exento and Gravado as
                            ' they were.
                            If InStr(ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : GoTo COMPL19
                            If InStr(ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : GoTo COMPL19
                            If InStr(ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : GoTo COMPL19
                            ' Workers whose first or second rest day is "DOMINGO" receive nothing
                            ' on this path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False : GoTo COMPL19
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * ESPIRIT.MOD_GLOBAL.gPARAMS02.PrimaDominical
                            lMontoMinimo = IIf(.Item("19").Exento_UMA, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > lMontoMinimo * .Item("19").Cap1 Then
                                .Item("EX19").Total = lMontoMinimo * .Item("19").Cap1
                                .Item("19").Exento = lMontoMinimo * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
COMPL19:
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "20" is days × SueldoDiario, with the day count taken either from the capture or
    ''' from the "DVAC" entry. The two entries are kept in step: a captured day count is copied into
    ''' DVAC.Cap1, and a DVAC-derived count is copied into 20.Cap1.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        ' A captured nonzero Cap1 is read as days; otherwise Cap2 is taken as a
                        ' ready amount.
                        If .Item("20").Cap1 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Example: DVAC.Total = 6 and SueldoDiario = 400 give Total = 2400 and
                        ' Cap1 = 6. When DVAC.Total is zero or negative, Total keeps its previous
                        ' value.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' On every path the concept is treated as fully taxable, so Gravado equals
                    ' whatever Total holds, even when no branch above set it.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Entry point for concept "21". A captured entry is priced here directly; otherwise the
    ''' calculation goes to one of three variants chosen by TipoPrimaVacacional. After either path,
    ''' a captured "EX21" entry overrides the exempt amount.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cPERIODOS As CLS_COLLECTION_CONCEPTOS
            cPERIODOS = mCONCEPTOS
            Dim ctrab As CLS_TRABAJADORc
            ctrab = mTRABAJADOR
            Dim cperiodo As CLS_PERIODO
            cperiodo = mPERIODO
            Dim canuales As CLS_COLLECTION_CONCEPTOS
            canuales = mCONCEPTOSANUALES
            ' The exempt ceiling is 15 times the chosen daily amount. Example: a daily amount of
            ' 100 gives a ceiling of 1500.
            Dim lMontoMinimoT001 As Double = IIf(cPERIODOS.Item("21").Exento_UMA = True, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

            With cPERIODOS
                ' In the captured case the ceiling is not reduced by the yearly accumulation; it
                ' is compared against this period's Total alone. Cap1 is a day count priced at the
                ' worker's f_pvaca percentage, and Cap2 is an amount.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * ctrab.SueldoDiario * (ctrab.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' EX21 is reset first, so a zero Total leaves EX21 at 0, while Exento and
                    ' Gravado of "21" keep their prior values.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If lMontoMinimoT001 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = lMontoMinimoT001
                            .Item("21").Exento = lMontoMinimoT001
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Any value other than "P", "A" or "C" leaves every entry untouched.
                    If ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ctrab, cperiodo, cPERIODOS, canuales)
                    ElseIf ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ctrab, cperiodo, cPERIODOS, canuales)
                    ElseIf ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(ctrab, cperiodo, cPERIODOS, canuales)
                    End If
                End If
                ' A captured EX21.Cap1 replaces the exempt amount computed by either branch, and
                ' Gravado is recomputed from it.
                If .Item("EX21").Capturado Then
                    .Item("EX21").Total = .Item("EX21").Cap1
                    .Item("21").Exento = .Item("EX21").Cap1
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "21" as a percentage of the vacation pay of this period, with the exempt part drawn
    ''' from what is left of the yearly ceiling. When this variant is reached through
    ''' p_21_PRIMA_VACACIONAL_, Capturado is False, so the percentage branch runs.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim cPERIODOS As CLS_COLLECTION_CONCEPTOS
            cPERIODOS = mCONCEPTOS
            Dim ctrab As CLS_TRABAJADORc
            ctrab = mTRABAJADOR
            Dim cperiodo As CLS_PERIODO
            cperiodo = mPERIODO
            Dim canuales As CLS_COLLECTION_CONCEPTOS
            canuales = mCONCEPTOSANUALES
            Dim lMontoMinimoT001 As Double = IIf(cPERIODOS.Item("21").Exento_UMA = True, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
            With cPERIODOS
                If cPERIODOS.Item("21").Capturado Then
                    If cPERIODOS.Item("21").Cap1 Then
                        cPERIODOS.Item("21").Total = cPERIODOS.Item("21").Cap1 * ctrab.SueldoDiario * (ctrab.f_pvaca / 100)
                    ElseIf cPERIODOS.Item("21").Cap2 <> 0 Then
                        cPERIODOS.Item("21").Total = cPERIODOS.Item("21").Cap2
                    ElseIf cPERIODOS.Item("21").Cap3 <> 0 Then
                        ' Cap3 is read as a percentage of the combined Totals of "20" and "20A",
                        ' used in place of f_pvaca.
                        cPERIODOS.Item("21").Total = (cPERIODOS.Item("20").Total + cPERIODOS.Item("20A").Total) * (cPERIODOS.Item("21").Cap3 / 100)
                    Else
                        cPERIODOS.Item("21").Total = 0
                    End If
                Else
                    ' Example: 20.Total = 2400, 20A.Total = 0 and f_pvaca = 25 give 600. Cap1 then
                    ' records the combined day count of "20" and "20A".
                    cPERIODOS.Item("21").Total = (cPERIODOS.Item("20").Total + cPERIODOS.Item("20A").Total) * (ctrab.f_pvaca / 100)
                    cPERIODOS.Item("21").Cap1 = cPERIODOS.Item("20").Cap1 + cPERIODOS.Item("20A").Cap1
                End If
                ' With an annual collection, the allowance is the 15-day ceiling minus the exempt
                ' "21" amount already accumulated this year. In the first period of the year the
                ' full ceiling applies.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    Dim cEXENTAS As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim lMontoExento As Double
                    If mPERIODO.IsAnioInicio Then
                        lMontoExento = lMontoMinimoT001
                    Else
                        ' The ceiling and the accumulation are compared as text, so an exactly
                        ' used-up allowance yields 0 instead of a tiny floating-point remainder.
                        ' Otherwise the remainder is computed by subtraction.
                        If lMontoMinimoT001.ToString = cEXENTAS.AcumuladoAnual.ToString Then
                            lMontoExento = 0
                        Else
                            lMontoExento = lMontoMinimoT001 - cEXENTAS.AcumuladoAnual
                        End If
                    End If
                    If lMontoExento < 0 Then lMontoExento = 0
                    ' Example: ceiling 1500 and accumulation 900 leave 600. A Total of 500 is
                    ' fully exempt. A Total of 800 gives Exento = 600, Gravado = 200, and adds 200
                    ' to PGR1.
                    If lMontoExento > cPERIODOS.Item("21").Total Then
                        cPERIODOS.Item("EX21").Total = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Exento = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    ElseIf lMontoExento > 0 Then
                        cPERIODOS.Item("EX21").Total = lMontoExento
                        cPERIODOS.Item("PGR1").Total += (cPERIODOS.Item("21").Total - lMontoExento)
                        cPERIODOS.Item("21").Exento = lMontoExento
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    Else
                        cPERIODOS.Item("EX21").Total = 0
                        cPERIODOS.Item("21").Exento = 0
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    End If
                Else
                    ' Without an annual collection, the full 15-day ceiling is compared against
                    ' this period's Total.
                    If lMontoMinimoT001 > cPERIODOS.Item("21").Total Then
                        cPERIODOS.Item("EX21").Total = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("PGR1").Total += (cPERIODOS.Item("21").Total - lMontoMinimoT001)
                        cPERIODOS.Item("21").Exento = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    Else
                        cPERIODOS.Item("EX21").Total = lMontoMinimoT001
                        cPERIODOS.Item("21").Exento = lMontoMinimoT001
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    End If
                End If
                ' EXEN is accumulated with +=, so calling this function twice for the same period
                ' adds the exempt amount twice.
                cPERIODOS.Item("EXEN").Total += cPERIODOS.Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept "21" only in the period whose window contains the worker's anniversary in this
    ''' fiscal year. Days and percentage come from the dbTIPOSINTEGRACION row matching the worker
    ''' type and seniority.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim vDVAC As Integer = 0
            Dim vPVAC As Integer = 0
            Dim cPERIODOS As CLS_COLLECTION_CONCEPTOS
            cPERIODOS = mCONCEPTOS
            Dim ctrab As CLS_TRABAJADORc
            ctrab = mTRABAJADOR
            Dim cperiodo As CLS_PERIODO
            cperiodo = mPERIODO
            Dim canuales As CLS_COLLECTION_CONCEPTOS
            canuales = mCONCEPTOSANUALES
            Dim lMontoMinimoT001 As Double = IIf(cPERIODOS.Item("21").Exento_UMA = True, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
            ' FechaIngreso is used when set; when it holds the default date, FechaAlta is used
            ' instead.
            Dim fechaInicialTemp As Date = IIf(ctrab.FechaIngreso = Nothing, ctrab.FechaAlta, ctrab.FechaIngreso)
            ' A 29 February start date is moved to the 28th when the period's year is not leap, so
            ' that the pivot date built below exists.
            If Not cperiodo.IsBisiesto And fechaInicialTemp.Day.ToString = "29" And fechaInicialTemp.Month.ToString = "2" Then
                fechaInicialTemp = fechaInicialTemp.AddDays(-1)
            End If
            ' The pivot is the anniversary in Ejercicio, written as day/month/year text and parsed
            ' with CDate. The parse therefore depends on the current culture reading dates day
            ' first.
            Dim strFechaPivote As String = fechaInicialTemp.Day.ToString & "/" & fechaInicialTemp.Month.ToString & "/" & cperiodo.Ejercicio.ToString.Trim
            Dim FechaInicioPer As Date
            Dim FechaFinPer As Date
            Dim FlagCuandoSemanal As Boolean = False
            ' With "PA" the window is the pay period itself, and every period is eligible.
            If (ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "PA") Then
                FechaInicioPer = cperiodo.FechaInicial
                FechaFinPer = cperiodo.FechaFinal
                FlagCuandoSemanal = True
            End If
            ' With "IM" or "FM" the window is the whole MesAcumula month, from day 1 to Dias_Mes.
            ' Only the first period of that month (IM) or the last one (FM) is eligible.
            If (ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM") Then
                FechaInicioPer = CDate("1" & "/" & cperiodo.MesAcumula & "/" & cperiodo.Ejercicio)
                FechaFinPer = CDate(cperiodo.Dias_Mes & "/" & cperiodo.MesAcumula & "/" & cperiodo.Ejercicio)
                If cperiodo.IsMesInicio And ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    FlagCuandoSemanal = True
                End If
                If cperiodo.IsMesFin And ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FlagCuandoSemanal = True
                End If
            End If
            ' Payment requires an eligible period, a start date before the window, and the pivot
            ' inside the window. Example: start 15/3/2018, Ejercicio 2024 and a March window put
            ' the pivot 15/3/2024 inside it. When any condition fails, nothing is written.
            If FlagCuandoSemanal And fechaInicialTemp < FechaInicioPer And FechaInicioPer <= CDate(strFechaPivote) And FechaFinPer >= CDate(strFechaPivote) Then
                ' Seniority is the days from the start date to two months before the period start,
                ' divided by 365, truncated, plus one. Example: start 15/3/2018 and period start
                ' 11/3/2024 give 2128 days, 5.83, then 5, then 6.
                Dim lantiguedad As Double = (DateDiff(DateInterval.Day, fechaInicialTemp, cperiodo.FechaInicial.AddMonths(-2)) / 365)
                lantiguedad = Decimal.Truncate(lantiguedad)
                lantiguedad += 1
                ' Single quotes in the worker type are doubled for the filter expression. The
                ' seniority is matched as text, such as '6'.
                Dim drw() As System.Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lantiguedad & "'")
                ' When no row matches, days and percentage stay 0, so Total becomes 0.
                If drw.Length > 0 Then
                    vDVAC = drw(0)("dias_vacaciones")
                    vPVAC = drw(0)("porcentaje_prima")
                End If
                ' Example: 12 days, SueldoDiario 300 and 25% give 900. Cap1 records the 12 days.
                cPERIODOS.Item("21").Total = vDVAC * ctrab.SueldoDiario * (vPVAC / 100)
                cPERIODOS.Item("21").Cap1 = vDVAC
                ' The remaining-allowance logic here is the same as in the proportional variant,
                ' including the text comparison for an exactly used-up ceiling.
                If canuales IsNot Nothing Then
                    Dim cEXENTAS As CLS_CONCEPTO = canuales.Item("EX21")
                    Dim lMontoExento As Double
                    If mPERIODO.IsAnioInicio Then
                        lMontoExento = lMontoMinimoT001
                    Else
                        If lMontoMinimoT001.ToString.Trim = cEXENTAS.AcumuladoAnual.ToString.Trim Then
                            lMontoExento = 0
                        Else
                            lMontoExento = lMontoMinimoT001 - cEXENTAS.AcumuladoAnual
                        End If

                    End If
                    If lMontoExento < 0 Then lMontoExento = 0
                    If lMontoExento > cPERIODOS.Item("21").Total Then
                        cPERIODOS.Item("EX21").Total = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Exento = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    ElseIf lMontoExento > 0 Then
                        cPERIODOS.Item("EX21").Total = lMontoExento
                        cPERIODOS.Item("21").Exento = lMontoExento
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    ElseIf lMontoExento = 0 Then
                        cPERIODOS.Item("EX21").Total = 0
                        cPERIODOS.Item("21").Exento = 0
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    End If
                Else
                    If cPERIODOS.Item("21").Total > lMontoMinimoT001 Then
                        cPERIODOS.Item("EX21").Total = lMontoMinimoT001
                        cPERIODOS.Item("21").Exento = lMontoMinimoT001
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    Else
                        cPERIODOS.Item("EX21").Total = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Exento = cPERIODOS.Item("21").Total
                        cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "21" from captured values. Cap1 is a day count and Cap2 a percentage when both are
    ''' nonzero; otherwise Cap3 is taken as the amount.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim cPERIODOS As CLS_COLLECTION_CONCEPTOS
            cPERIODOS = mCONCEPTOS
            Dim ctrab As CLS_TRABAJADORc
            ctrab = mTRABAJADOR
            Dim cperiodo As CLS_PERIODO
            cperiodo = mPERIODO
            Dim canuales As CLS_COLLECTION_CONCEPTOS
            canuales = mCONCEPTOSANUALES
            Dim lMontoMinimoT001 As Double = IIf(cPERIODOS.Item("21").Exento_UMA = True, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

            ' When the entry is neither captured nor has a nonzero Cap3, Total keeps its previous
            ' value, and the exempt split below is still applied to it.
            If cPERIODOS.Item("21").Capturado Or cPERIODOS.Item("21").Cap3 <> 0 Then

                If cPERIODOS.Item("21").Cap1 <> 0 AndAlso cPERIODOS.Item("21").Cap2 <> 0 Then
                    cPERIODOS.Item("21").Total = cPERIODOS.Item("21").Cap1 * ctrab.SueldoDiario * (cPERIODOS.Item("21").Cap2 / 100)
                Else
                    cPERIODOS.Item("21").Total = cPERIODOS.Item("21").Cap3
                End If
            End If
            If canuales IsNot Nothing Then
                Dim cEXENTAS As CLS_CONCEPTO = canuales.Item("EX21")
                Dim lMontoExento As Double
                If mPERIODO.IsAnioInicio Then
                    lMontoExento = lMontoMinimoT001
                Else
                    ' Here the accumulation is subtracted directly, with no text comparison, and a
                    ' negative result is clamped to 0 on the next line.
                    lMontoExento = lMontoMinimoT001 - cEXENTAS.AcumuladoAnual
                End If
                If lMontoExento < 0 Then lMontoExento = 0
                ' When the allowance does not exceed Total, it becomes the exempt amount, which
                ' may be 0, and the rest is Gravado.
                If lMontoExento > cPERIODOS.Item("21").Total Then
                    cPERIODOS.Item("EX21").Total = cPERIODOS.Item("21").Total
                    cPERIODOS.Item("21").Exento = cPERIODOS.Item("21").Total
                    cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                Else
                    cPERIODOS.Item("EX21").Total = lMontoExento
                    cPERIODOS.Item("21").Exento = lMontoExento
                    cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                End If
            Else
                If lMontoMinimoT001 > cPERIODOS.Item("21").Total Then
                    cPERIODOS.Item("EX21").Total = cPERIODOS.Item("21").Total
                    cPERIODOS.Item("21").Exento = cPERIODOS.Item("21").Total
                    cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                Else
                    cPERIODOS.Item("EX21").Total = lMontoMinimoT001
                    cPERIODOS.Item("21").Exento = lMontoMinimoT001
                    cPERIODOS.Item("21").Gravado = cPERIODOS.Item("21").Total - cPERIODOS.Item("21").Exento
                End If
            End If
            ' EXEN is accumulated with +=, the same as in the proportional variant.
            cPERIODOS.Item("EXEN").Total += cPERIODOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as the amount. The concept is always fully taxable.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept "28I" is treated as fully exempt. Its Total, either captured from Cap1 or left as it
    ''' was, is mirrored into "EX28I".
    ''' </summary>
    Function p_28I_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("28I")
                If .Capturado Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS.Item("EX28I").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28I_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The same pattern as "22": a captured Cap1 is the amount, and the whole Total is taxable.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable, so a derived class can supply its own calculation. Total is Cap1 days ×
    ''' SueldoDiario, and the exempt part is what is left of a 30-day yearly ceiling.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, a nonzero Cap1 is read as days and a nonzero Cap2 as an amount.
                ' When both are zero, Total is 0.
                If mCONCEPTOS.Item("30").Cap1 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                ' When not captured, Cap1 is still priced as days, so a day count placed in Cap1
                ' without capture is paid.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The ceiling is 30 times the chosen daily amount. mANUALES is read without a null
            ' check, so an annual collection is required here.
            Dim lMontoMinimo As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)
            ' The text comparison turns an exactly used-up ceiling into 0; otherwise the
            ' accumulation is subtracted, and a negative result is clamped to 0.
            If CStr(lMontoMinimo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                lMontoMinimo = 0
            Else
                lMontoMinimo -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            lMontoMinimo = IIf(lMontoMinimo <= 0, 0, lMontoMinimo)
            ' Example: ceiling 3000 and accumulation 1000 leave 2000. A Total of 5000 gives EX30 =
            ' 2000, adds 3000 to PGR2, and sets Gravado to 3000.
            If mCONCEPTOS.Item("30").Total > lMontoMinimo Then
                mCONCEPTOS.Item("EX30").Total = lMontoMinimo
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = lMontoMinimo
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Here all of Total is exempt, so the amount added to PGR2 is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

#End Region




End Class
