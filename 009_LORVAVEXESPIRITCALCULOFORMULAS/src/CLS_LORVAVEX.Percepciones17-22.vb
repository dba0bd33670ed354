' Computes payroll perceptions for one worker in one period: worked holidays, worked rest days,
' Sunday premium, vacations, vacation premium and a productivity award. Each method reads the
' captured inputs Cap1, Cap2 and Cap3 of its concept from the shared concept collection and writes
' Total, Exento and Gravado on that concept. Several methods also add into the running totals PGR1
' and EXEN, and into companion exempt concepts such as EX17 or EX21, with +=, so each method
' should run once per calculation. Vacations (20) must run before the proportional vacation
' premium, which reads the totals of 20 and 20A. Errors are shown in a message box and the method
' returns, keeping any fields it had already written.
Imports System.Math
Imports System.Windows.Forms
Imports ESPIRIT.FuncionesBDD
Imports Espirit_INVERT.MOD_Funciones_Publicas
Imports Espirit_INVERT.MDI_PRINCIPAL
Imports Procnasa.v5.CrystalReports
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ESPIRIT.Calculos.Numerico
Imports ESPIRIT.Calculos.Fecha
Imports ESPIRIT.Rql

Imports LORVAVEX.ESPIRIT.CALCULO.COLECCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.ENTIDADES


Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO
#Region "p_17_FESTIVOTRABAJADO"
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The daily base for the exemption cap is the UMA when the concept is flagged
                    ' AplicaUma "SI", and the minimum wage otherwise.
                    Dim SMdia As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Each captured day pays double the daily salary, and Cap2 adds a fixed
                    ' amount. Example: Cap1 = 1 and SueldoDiario = 300 with Cap2 = 0 gives Total =
                    ' 600.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Half of the total is exempt up to a cap: 5 daily bases when fewer than 2
                    ' days were captured, and 10 daily bases otherwise. Example: Total 600 with
                    ' SMdia 100 gives half 300 against a cap of 500, so Exento = 300 and Gravado =
                    ' 300.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > SMdia * 5 Then
                            .Item("17").Exento = SMdia * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > SMdia * 10 Then
                            .Item("17").Exento = SMdia * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' The exempt part is mirrored into EX17 so it can be reported apart from the
                    ' taxable part.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "p_18_DESCANSOTRABAJADO"
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same rule as concept 17, applied to concept 18 and its companion EX18:
                    ' double salary per day plus Cap2, and half of the total exempt up to 5 or 10
                    ' daily bases.
                    Dim SMdia As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    ' Example: Cap1 = 3, SueldoDiario = 300 and Cap2 = 0 give Total = 1800, half
                    ' 900. With SMdia = 100 the cap is 1000, so Exento = 900 and Gravado = 900.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > SMdia * 5 Then
                            .Item("18").Exento = SMdia * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > SMdia * 10 Then
                            .Item("18").Exento = SMdia * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "p_19_PRIMA_DOMINICAL_"
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Daily base for the exemption: the UMA or the minimum wage, chosen by the concept's
        ' Exento_UMA flag.
        Dim SD_Diario As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Nothing is computed unless a day count was captured or the concept is marked
                    ' as captured. Otherwise Total, Exento and Gravado keep the values they
                    ' already had.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        ' Cap2 takes priority over Cap1. When Cap2 is set, the exclusion rules by
                        ' worker type, department, position and rest day below are not applied.
                        If .Item("19").Cap2 <> 0 Then
                            'primera validacion si hay captura en capital 2 se debe calcular las
                            'primas dominicales
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            SD_Diario = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Up to one daily base per Sunday is exempt. Example: Cap2 = 2,
                            ' SueldoDiario = 400 and PrimaDominical = 0.25 give Total = 200. With
                            ' a daily base of 100 the cap is 200, so the whole 200 is exempt.
                            If .Item("19").Total > SD_Diario * .Item("19").Cap2 Then
                                .Item("EX19").Total = SD_Diario * .Item("19").Cap2
                                .Item("19").Exento = SD_Diario * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' The Cap1 path first checks whether the worker is excluded from the
                        ' premium. On a match it clears Capturado and leaves at once, so Total
                        ' keeps its previous value.
                        ElseIf .Item("19").Cap1 <> 0 Then

                            '----- codigo agregado para recalcular Prima Dominical de planta --------
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers whose first or second rest day is Sunday get no Sunday
                            ' premium.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            '-------------- fin codigo para recalculo prima dominical de plantas  ---------

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            SD_Diario = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exemption cap is one daily base per Cap1 Sunday, the same rule
                            ' as the Cap2 branch.
                            If .Item("19").Total > SD_Diario * .Item("19").Cap1 Then
                                .Item("EX19").Total = SD_Diario * .Item("19").Cap1
                                .Item("19").Exento = SD_Diario * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function
#End Region

#Region "p_20_VACACIONES_"
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'no hay que agregarle la cantidad de semana corrida xq ya se obtubo la 
            'cantidad compuesta en la primera llamada
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When captured, Cap1 is a number of days paid at the daily salary and is
                    ' copied to DVAC.Cap1. If Cap1 is zero, Cap2 is taken as a direct amount.
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        'hay que agregar la cantidad de dias obtenido al chkbox20
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total

                        End If
                    End If
                    ' Vacations are fully taxable: Exento is forced to 0 and the whole Total is
                    ' added to PGR1.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function
#End Region

#Region "p_21_PRIMA_VACACIONAL_"
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The yearly exemption limit for the vacation premium is 15 daily bases, using the
                ' UMA or the minimum wage. Example: a daily base of 100 gives 1500.
                Dim SM_Anual As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A captured premium is computed here: Cap1 days at the worker's f_pvaca percent,
                ' else Cap2 as an amount, else zero. The yearly exempt already accumulated is not
                ' considered, and EX21 is not added to EXEN on this path.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If SM_Anual > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - SM_Anual
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = SM_Anual
                            .Item("21").Exento = SM_Anual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' A premium that is not captured is handled by the method named in
                    ' TipoPrimaVacacional: "P" proportional, "A" anniversary, "C" captured. Any
                    ' other value leaves concept 21 untouched.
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
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function

#End Region

#Region "p_21_PRIMA_VACACIONAL_PROPORCIONAL_"
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SM_Anual As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' When captured, the first non-zero input decides the total: Cap1 days at f_pvaca
                ' percent, Cap2 as an amount, or Cap3 as a percent applied to the vacation pay in
                ' 20 plus 20A.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If

                Else
                    ' When not captured, the premium is f_pvaca percent of this period's vacation
                    ' pay, and Cap1 records the combined days. Example: 20 + 20A totals of 3000 at
                    ' 25 percent give 750.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                Dim ConceptoEX21 As CLS_CONCEPTO
                Dim ExentoTope As Double

                ' With yearly accumulators available, the exemption left is the 15-day limit minus
                ' the EX21 already accumulated this year. In the first period of the year the
                ' whole limit is available.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    ConceptoEX21 = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        ExentoTope = SM_Anual
                    Else
                        ' The limit and the accumulated value are compared as text. When they
                        ' print identically, nothing exempt is left. Otherwise the numeric
                        ' difference is used, and a negative result is clamped to zero below.
                        If CStr(SM_Anual.ToString) = CStr(ConceptoEX21.AcumuladoAnual.ToString) Then
                            ExentoTope = 0
                        Else
                            ExentoTope = SM_Anual - ConceptoEX21.AcumuladoAnual

                        End If
                    End If
                    If ExentoTope < 0 Then
                        ExentoTope = 0
                    End If

                    ' Example: a limit of 1500 with 1200 accumulated leaves ExentoTope = 300. A
                    ' Total of 500 then gives Exento 300 and Gravado 200. A Total of 250 would be
                    ' fully exempt.
                    If ExentoTope > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf ExentoTope > 0 Then
                        .Item("EX21").Total = ExentoTope
                        .Item("PGR1").Total += .Item("21").Total - ExentoTope
                        .Item("21").Exento = ExentoTope
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without yearly accumulators, the full 15-day limit is applied to this period
                    ' alone.
                    If SM_Anual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - SM_Anual
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SM_Anual
                        .Item("21").Exento = SM_Anual
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' The exempt part is added to the overall exempt total EXEN on every path through
                ' this method.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
#End Region


#Region "p_21_PRIMA_VACACIONAL_ANIVERSARIO_"
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim IsVacAniv As Boolean = False
                Dim SM_Anual As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Seniority counts from FechaIngreso, and falls back to FechaAlta when
                ' FechaIngreso is the default date value.
                Dim FechaAcumula As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' A February 29 start date is moved to February 28 in non-leap years, so the
                ' anniversary built below is a valid date.
                If mPERIODO.IsBisiesto = False And FechaAcumula.Day.ToString = "29" And FechaAcumula.Month.ToString = "2" Then
                    FechaAcumula = FechaAcumula.AddDays(-1)
                End If
                ' The anniversary in the period's fiscal year is built as day/month/year text and
                ' later parsed with CDate. The parse depends on the current culture reading dates
                ' day-first.
                Dim FechaAniver As String = FechaAcumula.Day.ToString + "/" + FechaAcumula.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                Dim antiguedad As Double
                Dim DiasVacaciones As Integer = 0
                Dim PorcentajePrima As Integer = 0

                Dim ExentoTope As Double
                Dim DiasSemanaCorrompidas As Integer

                Dim PI_Ini As Date
                Dim PI_Fin As Date


                ' The window that must contain the anniversary depends on Frecuencia_PrimaVac.
                ' "PA" uses the period's own dates and always allows payment.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    PI_Ini = mPERIODO.FechaInicial
                    PI_Fin = mPERIODO.FechaFinal
                    IsVacAniv = True
                End If
                ' "IM" and "FM" use the whole accumulation month. Payment is allowed only in that
                ' month's first period for "IM", or its last period for "FM", so the premium is
                ' paid once per month window.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    PI_Ini = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    PI_Fin = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        IsVacAniv = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        IsVacAniv = True
                    End If
                End If

                ' The premium is paid only when the window contains the anniversary and the worker
                ' started before the window opened. Any other value of Frecuencia_PrimaVac leaves
                ' IsVacAniv false, so nothing is computed.
                If IsVacAniv And FechaAcumula < PI_Ini And PI_Ini <= CDate(FechaAniver) And PI_Fin >= CDate(FechaAniver) Then
                    ' Seniority is whole years from the start date to two months before the period
                    ' start, plus one. Example: 1800 days gives 4.93, truncated to 4, so the year
                    ' looked up is 5.
                    antiguedad = DateDiff(DateInterval.Day, FechaAcumula, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    antiguedad = Decimal.Truncate(CDec(antiguedad))
                    antiguedad += 1

                    ' Vacation days and premium percent come from the integration table row for
                    ' the worker type and that seniority year. Quotes in the type are doubled for
                    ' the filter expression.
                    Dim drFila() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")

                    ' If no row matches, days and percent stay 0, so the premium Total is 0.
                    If drFila.Length > 0 Then
                        DiasVacaciones = drFila(0)("dias_vacaciones")
                        PorcentajePrima = drFila(0)("porcentaje_prima")
                    End If

                    ' Premium = vacation days × daily salary × percent. Example: 12 days at 300
                    ' with 25 percent gives 900. Cap1 records the days.
                    .Item("21").Total = (DiasVacaciones * mTRABAJADOR.SueldoDiario) * (PorcentajePrima / 100)
                    .Item("21").Cap1 = DiasVacaciones

                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        'Se agrego un pago proporcional y unico, para evitar que se pague por cada periodo lo cual superaria el monto gravado
                        .Item("21").Cap3 = .Item("21").Total / 365
                        DiasSemanaCorrompidas = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaAcumula.Day.ToString & "/" & FechaAcumula.Month.ToString & "/" & Date.Now.Year)) And (mPERIODO.FechaFinal >= CDate(FechaAcumula.Day.ToString & "/" & FechaAcumula.Month.ToString & "/" & Date.Now.Year))
                        .Item("21").Total = .Item("21").Cap3 * DiasSemanaCorrompidas
                    End If

                    ' The exemption uses the same yearly-limit logic as the proportional method.
                    ' Here, though, the exempt-limited branches do not add the taxable excess to
                    ' PGR1.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim ConceptoEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            ExentoTope = SM_Anual
                        Else
                            If CStr(SM_Anual.ToString.Trim) = CStr(ConceptoEX21.AcumuladoAnual.ToString.Trim) Then
                                ExentoTope = 0
                            Else
                                ExentoTope = SM_Anual - ConceptoEX21.AcumuladoAnual
                            End If
                        End If
                        If ExentoTope < 0 Then
                            ExentoTope = 0
                        End If

                        ' Once ExentoTope is clamped to zero or more, exactly one of these three
                        ' branches applies.
                        If ExentoTope > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf ExentoTope > 0 Then
                            .Item("EX21").Total = ExentoTope
                            .Item("21").Exento = ExentoTope
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf ExentoTope = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without yearly accumulators, a Total that reaches the 15-day limit is
                        ' exempt up to the limit, and the excess is added to PGR1.
                        If .Item("21").Total >= SM_Anual Then
                            .Item("EX21").Total = SM_Anual
                            .Item("PGR1").Total += .Item("21").Total - SM_Anual
                            .Item("21").Exento = SM_Anual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If
                ' This addition also runs when no anniversary fell in the window, adding whatever
                ' EX21 already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
#End Region

#Region "p_21_PRIMA_VACACIONAL_CAPTURADA_"
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim SM_Anual As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Computed only when the concept is captured or Cap3 holds a value. Otherwise
                ' Total keeps its previous value and only the exemption below is recalculated.
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    ' Cap1 days at Cap2 percent of the daily salary is used only when both are
                    ' non-zero. Otherwise Cap3 is taken as the amount. Example: 10 days, 300 daily
                    ' and 25 percent give 750.
                    If .Item("21").Cap1 <> 0 AndAlso _
                      .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                Dim ConceptoEX21 As CLS_CONCEPTO
                Dim ExentoTope As Double

                If mCONCEPTOSANUALES IsNot Nothing Then
                    ConceptoEX21 = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        ExentoTope = SM_Anual
                    Else
                        ' Unlike the other modes, the remaining exemption is a plain subtraction,
                        ' with negatives clamped to zero below.
                        ExentoTope = SM_Anual - ConceptoEX21.AcumuladoAnual
                    End If
                    If ExentoTope < 0 Then
                        ExentoTope = 0
                    End If

                    ' When the remaining exemption does not cover the Total, the part above
                    ' ExentoTope goes to PGR1. Example: ExentoTope 300 and Total 750 give Exento
                    ' 300, Gravado 450, and 450 added to PGR1.
                    If ExentoTope > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = ExentoTope
                        .Item("PGR1").Total += .Item("21").Total - ExentoTope
                        .Item("21").Exento = ExentoTope
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If SM_Anual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - SM_Anual
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SM_Anual
                        .Item("21").Exento = SM_Anual
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' The exempt amount is added to EXEN, as in the other two modes.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function
#End Region

#Region "p_22_PREMIOxPRODUCTIVIDAD_"
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'primera validacion si se encuenta capturado el cap1 es el total
                If .Item("22").Cap1 <> 0 Then
                    ' The first non-zero of Cap1, Cap2 and Cap3 is taken as the award amount. If
                    ' all three are zero, Total keeps its previous value and is still added to
                    ' PGR1.
                    .Item("22").Total = .Item("22").Cap1
                Else
                    'segunda validacion si hay captura en capital 2 , es el total resultante
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("22").Total
                ' The award has no exemption, so the whole Total is taxable.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
#End Region


End Class
