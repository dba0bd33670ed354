' Computes payroll earning concepts 20 (vacation days), 21 (vacation premium), 22, 29, 30
' (aguinaldo), 31 (PTU), 40 and 41 by reading and writing entries of one shared concept collection
' keyed by code, with each entry holding Capturado, Cap1 to Cap3, Total, Exento and Gravado. The
' rates and options come from the global gPARAMS02, and the anniversary premium also looks up the
' global table dbTIPOSINTEGRACION. Call order matters: 21 in proportional mode reads the totals of
' 20 and 20A, 20 reads DVAC, and 40 and 41 read the day counters DNOM, DVIG, DAUS and DPEND, so
' those entries must be filled first. The exempt part of 21 and 30 is capped by a limit of 15 or
' 30 daily UMA or minimum wages, less the exemption already accumulated for the year in EX21 or
' EX30. Each function declares no return type and assigns no result, so callers get Nothing and
' all output goes into the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CBMAESTROS
        Implements I_FORMULARIO

        '=========================FUNCIONES DE PERCEPCIONES===========================================
        '20 VACACIONES-DIAS
        Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' A captured Cap1 is read as a number of days and priced at the daily salary; for
            ' example, Cap1 = 3 with SueldoDiario = 500 gives Total = 1500, and the 3 days are
            ' copied into DVAC.Cap1. When Cap1 is zero, Cap2 is taken as a ready amount.
            Try
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                '**************
                If Conceptos.Item("20").Capturado = True Then
                    If Conceptos.Item("20").Cap1 <> 0 Then
                        Conceptos.Item("20").Total = Conceptos.Item("20").Cap1 * Trabajador.SueldoDiario
                        Conceptos.Item("DVAC").Cap1 = Conceptos.Item("20").Cap1
                    Else
                        Conceptos.Item("20").Total = Conceptos.Item("20").Cap2
                    End If
                Else
                    ' If the entry is not captured and DVAC holds no positive days, Total keeps
                    ' whatever value it already had, and Exento and Gravado below are derived from
                    ' that value.
                    If Conceptos.Item("DVAC").Total > 0 Then
                        Conceptos.Item("20").Total = Trabajador.SueldoDiario * Conceptos.Item("DVAC").Total
                        Conceptos.Item("20").Cap1 = Conceptos.Item("DVAC").Total
                    End If
                End If
                ' The vacation pay has no exempt part, so all of Total becomes Gravado.
                Conceptos.Item("20").Exento = 0
                Conceptos.Item("20").Gravado = (Conceptos.Item("20").Total - Conceptos.Item("20").Exento)
                '*************
            Catch ex As Exception
                ' Any exception only shows a message box and returns, so entries written before
                ' the failing step keep their new values.
                MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
            End Try
        End Function
        '21 PRIMA-VACACIONAL
        Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            ' The captured branch sets only Total: Cap1 days times SueldoDiario times the f_pvaca
            ' percent, for example 6 × 400 × 25/100 = 600, or else Cap2 as an amount, or else 0.
            ' On this path no Exento, Gravado or EXEN update is made. The non-captured path hands
            ' all the work, including the exemption, to one of the three variants below.
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim salarioLimite As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If CONCEPTOS.Item("21").Capturado Then
                    If CONCEPTOS.Item("21").Cap1 <> 0 Then
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                    ElseIf CONCEPTOS.Item("21").Cap2 <> 0 Then
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap2
                    Else
                        CONCEPTOS.Item("21").Total = 0
                    End If
                Else
                    ' The global TipoPrimaVacacional chooses the method: "P" is proportional to
                    ' vacation pay, "A" pays on the anniversary, and "C" uses captured values. Any
                    ' other value leaves concept 21 unchanged.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOANUAL)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOANUAL)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOANUAL)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Proportional premium: a percentage of this period's vacation pay (20 plus 20A), followed
        ''' by the yearly exemption cap.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                '******************************************************************
                Dim RefValor As CLS_CONCEPTO
                Dim IsGravadoUma As Double
                ' The exempt ceiling for the year is 15 daily UMA when the concept's Exento_UMA
                ' flag is set, or else 15 daily minimum wages; for example, a UMA of 100 gives
                ' 1500.
                Dim salarioLimite As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If CONCEPTOS.Item("21").Capturado Then
                    If CONCEPTOS.Item("21").Cap1 <> 0 Then
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                    ElseIf CONCEPTOS.Item("21").Cap2 <> 0 Then
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap2
                    ElseIf CONCEPTOS.Item("21").Cap3 <> 0 Then
                        ' A captured Cap3 is read as a percent of the combined vacation pay of 20
                        ' and 20A.
                        CONCEPTOS.Item("21").Total = (CONCEPTOS.Item("20").Total + CONCEPTOS.Item("20A").Total) * (CONCEPTOS.Item("21").Cap3 / 100)
                    Else
                        CONCEPTOS.Item("21").Total = 0
                    End If
                Else
                    ' Example: 20.Total = 3000, 20A.Total = 0 and f_pvaca = 25 give a Total of
                    ' 750. Cap1 keeps the combined days so the result shows the base it came from.
                    CONCEPTOS.Item("21").Total = (CONCEPTOS.Item("20").Total + CONCEPTOS.Item("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                    CONCEPTOS.Item("21").Cap1 = CONCEPTOS.Item("20").Cap1 + CONCEPTOS.Item("20A").Cap1
                End If
                '********** EXENTO POR UMA ******************
                If Not CONCEPTOANUAL Is Nothing Then
                    ' EX21 in the annual collection carries the premium already exempted earlier
                    ' in the year. The cap is applied only when an annual collection is passed in.
                    RefValor = CONCEPTOANUAL.Item("EX21")
                    '****** REGION A RESTAR AL ACUMULADO EL MES ANTERIOR ****************
                    If PERIODO.IsAnioInicio Then
                        ' In the year's first period nothing has been accumulated yet, so the
                        ' whole ceiling is still open.
                        IsGravadoUma = salarioLimite
                    Else
                        ' The ceiling and the accumulated amount are compared as text. Equal
                        ' renderings mean the ceiling is used up; otherwise the rest is the
                        ' difference, which is raised to 0 below if it is negative.
                        If salarioLimite.ToString = RefValor.AcumuladoAnual.ToString Then
                            IsGravadoUma = 0
                        Else
                            IsGravadoUma = salarioLimite - RefValor.AcumuladoAnual
                        End If
                    End If
                    If IsGravadoUma < 0 Then
                        IsGravadoUma = 0
                    End If
                    ' Exento is the smaller of Total and the open ceiling, and the remainder is
                    ' Gravado. Example: ceiling 1500, accumulated 1200, open 300, Total 750 gives
                    ' Exento 300 and Gravado 450. EX21.Total records this period's exemption, and
                    ' that value is then added into EXEN.
                    CONCEPTOS.Item("21").Exento = IIf(CONCEPTOS.Item("21").Total > IsGravadoUma, IsGravadoUma, CONCEPTOS.Item("21").Total)
                    CONCEPTOS.Item("21").Gravado = (CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento)
                    CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Exento
                    '********************************************
                End If
                '******************************************************************
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX21").Total
                '******************************************************************
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Anniversary premium: paid only in the period whose window contains the worker's hiring
        ''' anniversary in the fiscal year. Days and percent come from the integration table by
        ''' seniority.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                '******************************************************************
                Dim RefValor As CLS_CONCEPTO
                Dim GravadoUma As Double
                Dim aux As Integer = 0
                Dim aux2 As Integer = 0
                Dim salarioLimite As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' FechaIngreso wins when it is set; an unset Date equals Nothing, and then
                ' FechaAlta is used. IIf evaluates both properties either way.
                Dim FechaAlta As Date = IIf(TRABAJADOR.FechaIngreso = Nothing, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)
                ' In a non-leap fiscal year, a 29 February start date moves to the 28th so the
                ' anniversary string below forms a real date.
                If PERIODO.IsBisiesto = False And FechaAlta.Day.ToString = "29" And FechaAlta.Month.ToString = "2" Then
                    FechaAlta = FechaAlta.AddDays(-1)
                End If
                ' Fechacorte is the anniversary in the fiscal year, built as day/month/year text.
                ' Here and in the window strings below, the implicit conversion to Date assumes a
                ' day-first culture.
                Dim Fechacorte As String = FechaAlta.Day.ToString & "/" & FechaAlta.Month.ToString & "/" & PERIODO.Ejercicio.ToString.Trim
                Dim fechAniva As Date
                Dim UltfechAniva As Date
                Dim isAniversario As Boolean = False
                ' With frequency "PA" the window is the period itself and the check runs in every
                ' period.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fechAniva = PERIODO.FechaInicial
                    UltfechAniva = PERIODO.FechaFinal
                    isAniversario = True
                End If
                ' With "IM" or "FM" the window is the whole accumulation month, but the check runs
                ' only in that month's first period (IM) or last period (FM).
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    fechAniva = "1/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                    UltfechAniva = PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                    If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        isAniversario = True
                    End If
                    If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        isAniversario = True
                    End If
                End If
                ' The premium applies only when the hire date is before the window start and the
                ' anniversary falls inside the window, with both ends inclusive. Otherwise concept
                ' 21 and EX21 are left as they are, and only the EXEN addition below runs.
                If isAniversario = True And FechaAlta < fechAniva And fechAniva <= Fechacorte And UltfechAniva >= Fechacorte Then
                    '*************************************************************************
                    Dim amt_mes As Double = DateDiff(DateInterval.Day, FechaAlta, PERIODO.FechaInicial.AddMonths(-2)) / 365
                    ' Seniority counts days from the hire date to two months before the period
                    ' start, divided by 365, cut to whole years, plus one. For example, a hire on
                    ' 10 Mar 2018 and a period starting 1 Mar 2024 give about 2123 days, then 5.8,
                    ' then 5, then 6.
                    amt_mes = Decimal.Truncate(amt_mes)
                    amt_mes = amt_mes + 1
                    '******************************************************************
                    Dim COLECCION() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & amt_mes & "'")
                    If COLECCION.Length > 0 Then
                        aux = COLECCION(0)("dias_vacaciones")
                        aux2 = COLECCION(0)("porcentaje_prima")
                    End If
                    ' With no matching row, both days and percent stay 0 and the Total is 0.
                    ' Example: 12 days × 400 × 25/100 = 1200. Cap1 stores the days granted.
                    CONCEPTOS.Item("21").Total = aux * (TRABAJADOR.SueldoDiario) * (aux2 / 100)
                    CONCEPTOS.Item("21").Cap1 = aux 'FECHAS

                    ' For company key "009", Cap3 is replaced by the yearly premium spread per day
                    ' (Total / 365), and Total is rebuilt from that daily figure. The exemption
                    ' below then works on the rebuilt Total.
                    If TRABAJADOR.ClaveCompania.Trim = "009" Then
                        'cAUT - FORMULA DE LA 3
                        CONCEPTOS.Item("21").Cap3 = CONCEPTOS.Item("21").Total / 365
                        Dim AUT As Integer = DateDiff("d", "16/01/2014", FechaAlta.Day.ToString & "/" & FechaAlta.Month.ToString & "/" & DateTime.Now.Year) And (PERIODO.FechaFinal >= FechaAlta.Day.ToString & "/" & FechaAlta.Month.ToString & "/" & DateTime.Now.Year)
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap3 * AUT
                    End If

                    '**********************CALCULO EXENTO UMA***********************************
                    If Not CONCEPTOANUAL Is Nothing Then
                        RefValor = CONCEPTOANUAL.Item("EX21")
                        '****** REGION A RESTAR AL ACUMULADO EL MES ANTERIOR ****************
                        If PERIODO.IsAnioInicio Then
                            ' These are the same ceiling rules as the proportional variant: full
                            ' ceiling in the year's first period, zero when the text matches the
                            ' accumulated amount, otherwise the difference raised to no less than
                            ' 0.
                            GravadoUma = salarioLimite
                        Else
                            If salarioLimite.ToString.Trim = RefValor.AcumuladoAnual.ToString.Trim Then
                                GravadoUma = 0
                            Else
                                GravadoUma = salarioLimite - RefValor.AcumuladoAnual
                            End If
                        End If
                        If GravadoUma < 0 Then
                            GravadoUma = 0
                        End If
                        ' Exento is capped by the open ceiling; EX21 records it, and the EXEN
                        ' addition below picks it up.
                        CONCEPTOS.Item("21").Exento = IIf(CONCEPTOS.Item("21").Total > GravadoUma, GravadoUma, CONCEPTOS.Item("21").Total)
                        CONCEPTOS.Item("21").Gravado = (CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento)
                        CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Exento
                    End If
                End If
                '******************************************************************
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX21").Total
                '******************************************************************
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured premium: used when the entry is marked captured or carries a nonzero Cap3.
        ''' Otherwise Total keeps its existing value and only the exemption is worked out again.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                '******************************************************************
                Dim RefValor As CLS_CONCEPTO
                Dim GravadoUma As Double
                Dim salarioLimite As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If CONCEPTOS.Item("21").Capturado Or CONCEPTOS.Item("21").Cap3 <> 0 Then
                    ' Cap1 days and a Cap2 percent are used only when both are nonzero; for
                    ' example, 10 × 400 × 30/100 = 1200. Otherwise Cap3 is taken as the amount.
                    If CONCEPTOS.Item("21").Cap1 <> 0 AndAlso CONCEPTOS.Item("21").Cap2 <> 0 Then
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS.Item("21").Cap2 / 100)
                    Else
                        CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap3
                    End If
                End If
                '**********************CALCULO EXENTO UMA***********************************
                If Not CONCEPTOANUAL Is Nothing Then
                    ' Unlike the other two variants there is no text-equality check here: the open
                    ' ceiling is the ceiling minus the accumulated amount, raised to 0 if
                    ' negative.
                    RefValor = CONCEPTOANUAL.Item("EX21")
                    '****** REGION A RESTAR AL ACUMULADO EL MES ANTERIOR ****************
                    If PERIODO.IsAnioInicio Then
                        GravadoUma = salarioLimite
                    Else
                        GravadoUma = salarioLimite - RefValor.AcumuladoAnual
                    End If
                    If GravadoUma < 0 Then
                        GravadoUma = 0
                    End If
                    CONCEPTOS.Item("21").Exento = IIf(CONCEPTOS.Item("21").Total > GravadoUma, GravadoUma, CONCEPTOS.Item("21").Total)
                    CONCEPTOS.Item("21").Gravado = (CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento)
                    CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Exento
                End If
                '******************************************************************
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX21").Total
                '******************************************************************
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
            End Try
        End Function
        '22 PREMIO POR PRODUCTIVIDAD
        Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Premio por productividad: the first nonzero capture field becomes Total, checked in
            ' the order Cap1, Cap2, Cap3. If all three are zero, Total keeps its previous value.
            Try
                With mCONCEPTOS
                    ' Total is then added to the running PGR1 total, so each call for the same
                    ' period adds again.
                    If .Item("22").Cap1 <> 0 Then
                        .Item("22").Total = .Item("22").Cap1
                    ElseIf .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    ElseIf .Item("22").Cap3 <> 0 Then
                        .Item("22").Total = .Item("22").Cap3
                    End If
                    '***************
                    .Item("PGR1").Total += .Item("22").Total
                    ' Productivity pay has no exemption and is fully taxable.
                    .Item("22").Exento = 0
                    .Item("22").Gravado = (.Item("22").Total - .Item("22").Exento)
                    '***************
                End With
            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
            End Try
        End Function
        '29 OTRAS PERCEPCIONES
        Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Same first-nonzero-capture rule and PGR1 accumulation as concept 22. This concept is
            ' also fully taxable.
            Try
                With mCONCEPTOS
                    If .Item("29").Cap1 <> 0 Then
                        .Item("29").Total = .Item("29").Cap1
                    ElseIf .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    ElseIf .Item("29").Cap3 <> 0 Then
                        .Item("29").Total = .Item("29").Cap3
                    End If
                    '***************
                    .Item("PGR1").Total += .Item("29").Total
                    .Item("29").Exento = 0
                    .Item("29").Gravado = (.Item("29").Total - .Item("29").Exento)
                    '***************
                End With
            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
            End Try
        End Function
        '30 AGUINALDO
        Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' Aguinaldo is Overridable, so a derived formula class can replace it. Captured Cap1
            ' is days times SueldoDiario, or else Cap2 is an amount, or else 0. When not captured,
            ' Cap1 is still read as days.
            Try
                If mCONCEPTOS.Item("30").Capturado Then
                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                '**********************************************************
                Dim Dias As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The open exemption is 30 daily UMA (when Exento_UMA is set) or 30 minimum wages,
                ' less EX30's annual accumulation, raised to no less than 0. mANUALES must be
                ' supplied, since it is read without a Nothing check.
                Dias = Dias - mANUALES.Item("EX30").AcumuladoAnual
                Dias = IIf(Dias < 0, 0, Dias)
                If Dias = 0 Then
                    Dias = 0
                End If
                ' Example: UMA 100 gives 3000; accumulated 1000 leaves 2000; a Total of 5000 gives
                ' Exento 2000 and Gravado 3000. EX30 records this period's exemption.
                mCONCEPTOS.Item("30").Exento = IIf(mCONCEPTOS.Item("30").Total > Dias, Dias, mCONCEPTOS.Item("30").Total)
                mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                '**************************************************************
            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
            End Try
        End Function
        '31 PTU
        Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' PTU: a captured entry takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all
            ' are zero. A non-captured entry is left untouched. This function does not set Exento
            ' or Gravado.
            Try
                Dim salarioLimite As Double
                With mCONCEPTOS
                    If .Item("31").Capturado Then
                        If .Item("31").Cap1 <> 0 Then
                            .Item("31").Total = .Item("31").Cap1
                        ElseIf .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        ElseIf .Item("31").Cap3 <> 0 Then
                            .Item("31").Total = .Item("31").Cap3
                        Else
                            .Item("31").Total = 0
                        End If
                    End If
                    salarioLimite = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                End With
            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Punctuality bonus: either captured, or worked out from a global factor or amount chosen
        ''' by the worker's category, then capped. It is always fully taxable.
        ''' </summary>
        Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                ' The base day rate is the daily UMA when AplicaUma is "SI", or else the minimum
                ' wage. The cap is that rate times the DNOM days.
                Dim SalarioDiario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SalarioIntegrado As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dias_Trabajados As Double = mCONCEPTOS.Item("DNOM").Total
                Dim limitePremio As Double = SalarioDiario * Dias_Trabajados
                With mCONCEPTOS.Item("40")
                    ' Captured values are taken as they are; the DNOM cap below applies only to
                    ' worked-out totals.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Category "C" uses the Cp factor per day, or the fixed Cc amount if Cp is
                        ' not positive. Other categories use the Sp factor per day, or Sc read as
                        ' a 15-day amount prorated per day. The days are DVIG − DAUS + DPEND. If
                        ' no parameter is positive, Total keeps its previous value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = SalarioDiario * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = SalarioDiario * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If
                        ' Example: rate 100, factor 0.1 and days 15 − 1 + 0 = 14 give 140. With
                        ' DNOM = 14 the cap is 1400, so 140 stands.
                        If .Total >= limitePremio Then
                            .Total = limitePremio
                        End If
                    End If
                    .Exento = 0
                    .Gravado = (.Total - .Exento)
                End With
            Catch ex As Exception
                MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Attendance bonus: same structure, base rate and cap as the punctuality bonus, driven by
        ''' the PremioAsistencia parameters.
        ''' </summary>
        Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                Dim SalarioDiario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SalarioIntegrado As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dias_Trabajados As Double = mCONCEPTOS.Item("DNOM").Total
                Dim limitePremio As Double = SalarioDiario * Dias_Trabajados
                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = SalarioDiario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For categories other than "C", the Sc 15-day amount is checked
                            ' before the Sp factor here, which is the reverse of the punctuality
                            ' bonus order. When both are set, Sc decides.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = SalarioDiario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If
                        ' Worked-out totals are capped at the base rate times DNOM days; captured
                        ' totals are not capped.
                        If .Total >= limitePremio Then
                            .Total = limitePremio
                        End If
                    End If
                    .Exento = 0
                    .Gravado = (.Total - .Exento)
                End With
            Catch ex As Exception
                MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
