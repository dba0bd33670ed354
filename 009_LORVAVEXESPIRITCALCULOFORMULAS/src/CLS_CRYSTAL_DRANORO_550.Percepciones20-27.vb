' Computes payroll perceptions for one worker in one period: vacation pay, proportional vacation,
' several vacation-premium variants, prior-year premium, productivity bonus, gratification,
' excess-payment discount, incentive and rent aid. Each function works in place on the shared
' concept collection keyed by code. It sets Total, Exento and Gravado, and most of the functions
' add their Total into "PGR1". The premium variants record their exempt share in "EX21" and add it
' to "EXEN". Call order matters: p_20A_VacacionesProporcionNom writes concept 21's Cap1 and marks
' it captured, and the proportional premium reads the totals of 20 and 20A. Each function catches
' its own errors, shows them in a message box and returns Nothing, so an earlier write can stay in
' the collection after a failure.
Imports LORVAVEX.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO
    ''' <summary>
    ''' Vacation pay. A captured value takes priority over the vacation days already in "DVAC". With
    ''' neither, concept 20's Total keeps whatever it already held, and that value still feeds PGR1
    ''' and Gravado below.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (MOVIMIENTOS_CONTABLES)
        'Tipo que usa la FORMULA (MOVIMIENTOS_FOLIOS)
        'Tipo que usa la FORMULA (NOMINA_CREDITOS)
        'Tipo que usa la FORMULA (NOMINA_IP_TABULADOR_SBC)
        'Tipo que usa la FORMULA (NOMINA_MOV_ACUM) 
        'Tipo que usa la FORMULA (NOMINA_VARIABLES) 
        'Tipo que usa la FORMULA (PERIODOS_NOMINADOS)
        'Tipo que usa la FORMULA (TABLA_CREDITOS) 
        'Objeto para manejo de Conceptos del Trabajador
        Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
        'Inserta valor para usarse posteriormente 
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' S O L O   S I   E L    V A L O R   F U E::
            ' SE CAPTURO??              A
            ' ES IMPORTE ??             B
            ' FIJADO EN PERIODO ??      C
            ' P A G O   D E   V A C A C I O N E S      DIAS
            If oConceptos("20").Capturado = True Then   ' A CAPTURA
                ' Cap1 holds days. For example, 6 days at a SueldoDiario of 500 give 3000. The
                ' days are copied into DVAC's Cap1 so the day concept matches the captured days.
                If oConceptos("20").Cap1 <> 0 Then
                    oConceptos("20").Total = oConceptos("20").Cap1 * oTrabajador.SueldoDiario
                    oConceptos("DVAC").Cap1 = oConceptos("20").Cap1
                Else
                    ' With no captured days, Cap2 is taken as a ready amount and used as it is.
                    oConceptos("20").Total = oConceptos("20").Cap2
                End If
            Else   '              B
                ' Not captured: DVAC's Total is read as paid vacation days. For example, 3 days at
                ' 500 give 1500, and the days are kept in Cap1 for later concepts such as the
                ' proportional premium.
                If oConceptos("DVAC").Total > 0 Then   ' SI HAY VACACIONES
                    oConceptos("20").Total = (oTrabajador.SueldoDiario * oConceptos("DVAC").Total)
                    oConceptos("20").Cap1 = oConceptos("DVAC").Total
                Else
                    'OK NO HAY DIAS PAGADOS POR VACACIONES
                End If
            End If
            ' DIAS BASES PARA CALCULO DE PROYECTOS EXENTO
            oConceptos("PGR1").Total += oConceptos("20").Total
            ' Vacation pay has no exempt part here, so Gravado always equals Total.
            oConceptos("20").Exento = 0
            oConceptos("20").Gravado = oConceptos("20").Total - oConceptos("20").Exento

        Catch ex As Exception
            ' The error is only shown. Execution continues with the caller, and any totals written
            ' before the failure remain.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation for the period. It looks up the worker's vacation days for the next
    ''' seniority year, turns them into a per-day fraction and applies that fraction to the days
    ''' paid in this payroll. It also primes concept 21 for the premium calculation.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            ' Days in the month of the period's start date. Only a value of 31 matters below.
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim vDiasMes As Integer = 0
            ' One extra day is paid only when all of these hold: the month has 31 days, the
            ' category starts with "Q", the period closes the month, the worker type starts with
            ' "C" and the PagoConfianza parameter is on.
            If DiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin = True And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                vDiasMes = 1
            End If
            'Aplica nuevos cambios a las tablas de Vacaciones
            'Buscaremos los dias de antiguedad del trabajador
            Dim Vacaciones() As DataRow
            Dim PorPrima, pvaca As Double
            ' Completed years of service plus one. A hire in December with a period ending the
            ' next January gives 1.
            Dim Year_Ant As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Matches the integration-type table on the trimmed worker type and the seniority
            ' year. The seniority value is compared as text.
            Vacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Year_Ant & "'")
            pvaca = 0
            ' With no matching row, pvaca stays 0. That makes 20A's Total 0 and writes 0 into
            ' concept 21's Cap1.
            If Vacaciones.Length > 0 Then
                Dim DiasV As Integer = CInt(Vacaciones(0).Item("dias_vacaciones"))
                PorPrima = CDbl(Vacaciones(0).Item("porcentaje_prima"))
                ' The yearly vacation days spread over 365 days. For example, 12 days give about
                ' 0.03288 per day.
                pvaca = DiasV / 365
            End If
            ' Marking 21 as captured with this fraction makes a later p_21_PRIMA_VACACIONAL_ take
            ' its captured branch. That branch multiplies Cap1 by SueldoDiario and by f_pvaca
            ' percent.
            oConceptos("21").Cap1 = pvaca
            oConceptos("21").Capturado = True
            oConceptos("20A").Cap1 = pvaca
            ' Example: a fraction of 0.03288, with DNOM 15, DPEND 0, one extra day and a daily
            ' salary of 500, gives 0.03288 × 16 × 500 ≈ 263.01.
            oConceptos("20A").Total = pvaca * (oConceptos("DNOM").Total + oConceptos("DPEND").Total + vDiasMes) * oTrabajador.SueldoDiario
            ' Fully taxable: nothing of 20A is exempt.
            oConceptos("20A").Exento = 0
            oConceptos("20A").Gravado = oConceptos("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    : PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (NOMINA_VARIABLES) 
        'Tipo que usa la FORMULA (PERIODOS_NOMINADOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim oConceptosAnuales = mCONCEPTOSANUALES
            ' The yearly exempt ceiling is 15 times either the daily UMA or the minimum wage,
            ' chosen by the concept's Exento_UMA flag. For example, a base of 100 gives 1500. IIf
            ' evaluates both products and returns Object, which is converted to Double here.
            Dim minimo As Double = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' CAPTURADAS
            If oConceptos("21").Capturado = True Then
                If oConceptos("21").Cap1 <> 0 Then
                    ' Cap1 holds premium days. Total is days × daily salary × f_pvaca percent. For
                    ' example, 12 × 500 × 25% = 1500.
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oTrabajador.f_pvaca / 100)
                ElseIf oConceptos("21").Cap2 <> 0 Then
                    oConceptos("21").Total = oConceptos("21").Cap2
                Else
                    oConceptos("21").Total = 0
                End If
                ' EX21 is reset so that a zero Total leaves no exempt amount from a previous call.
                oConceptos("EX21").Total = 0
                If oConceptos("21").Total <> 0 Then
                    ' Below the ceiling the whole premium is exempt, and PGR1 receives Total minus
                    ' minimo.
                    If minimo > oConceptos("21").Total Then
                        oConceptos("EX21").Total = oConceptos("21").Total
                        oConceptos("PGR1").Total += (oConceptos("21").Total - minimo)
                        oConceptos("21").Exento = oConceptos("21").Total
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        ' At or above the ceiling only minimo is exempt. For example, a Total of
                        ' 2000 against 1500 gives Exento 1500 and Gravado 500. This captured
                        ' branch does not add EX21 into EXEN.
                        oConceptos("EX21").Total = minimo
                        oConceptos("21").Exento = minimo
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End If
            Else
                ' Company "003" with category "C" always uses the anniversary rule, whatever the
                ' TipoPrimaVacacional parameter says. For "003" with any other category this
                ' branch computes nothing.
                If oTrabajador.ClaveCompania.Trim = "003" And oTrabajador.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                End If
                ' Every other company dispatches on the parameter: "P" proportional, "A"
                ' anniversary, "C" captured. Any other value leaves concept 21 untouched.
                If oTrabajador.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    :PRIMA VACACIONAL PROPORCIONAL
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (NOMINA_VARIABLES) 
        'Tipo que usa la FORMULA (PERIODOS_NOMINADOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim oConceptosAnuales = mCONCEPTOSANUALES
            ' Same ceiling as in the dispatcher: 15 × UMA or 15 × minimum wage.
            Dim minimo As Double = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' CAPTURADAS
            If oConceptos("21").Capturado = True Then
                If oConceptos("21").Cap1 <> 0 Then
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oTrabajador.f_pvaca / 100)
                ElseIf oConceptos("21").Cap2 <> 0 Then
                    oConceptos("21").Total = oConceptos("21").Cap2
                ElseIf oConceptos("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage applied to vacation pay plus proportional vacation. For
                    ' example, 3000 + 263 at 25 gives 815.75.
                    oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oConceptos("21").Cap3 / 100)
                Else
                    oConceptos("21").Total = 0
                End If
            Else
                ' Not captured: the worker's f_pvaca percent of concepts 20 and 20A. Cap1 is then
                ' set to their combined Cap1 values, which are days from 20 and the fraction from
                ' 20A.
                oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oTrabajador.f_pvaca / 100)
                oConceptos("21").Cap1 = oConceptos("20").Cap1 + oConceptos("20A").Cap1
            End If
            Dim concEX21 As CLS_CONCEPTO
            Dim montoexcento As Double
            ' With the annual collection available, the exemption is what remains of the yearly
            ' ceiling after EX21's accumulated annual amount. At the start of the year the full
            ' ceiling is available.
            If oConceptosAnuales Is Nothing = False Then
                concEX21 = oConceptosAnuales("EX21")
                If oPeriodo.IsAnioInicio = True Then
                    montoexcento = minimo
                Else
                    ' The two amounts are compared by their text form. Equal texts leave nothing
                    ' to exempt; otherwise the difference is used.
                    If minimo.ToString = concEX21.AcumuladoAnual.ToString Then
                        montoexcento = 0
                    Else
                        montoexcento = minimo - concEX21.AcumuladoAnual
                    End If
                End If
                ' The remainder is clamped at zero, so an accumulated amount above the ceiling
                ' cannot make the exempt part negative.
                If montoexcento < 0 Then
                    montoexcento = 0
                End If
                ' Example: a ceiling of 1500 with 1000 already accumulated leaves 500. A Total of
                ' 815.75 then gets Exento 500 and Gravado 315.75. A Total of 300 would be fully
                ' exempt.
                If montoexcento > oConceptos("21").Total Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                ElseIf montoexcento > 0 Then
                    oConceptos("EX21").Total = montoexcento
                    oConceptos("21").Exento = montoexcento
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = 0
                    oConceptos("21").Exento = 0
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            Else
                ' Without annual data the ceiling is applied per call, using the same rule as the
                ' captured branch of the dispatcher.
                If minimo > oConceptos("21").Total And oConceptos("21").Total > 0 Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("PGR1").Total += (oConceptos("21").Total - minimo)
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = minimo
                    oConceptos("21").Exento = minimo
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            End If
            'Exclusiones Para el calculo
            oConceptos("EXEN").Total += oConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    :PRIMA VACACIONAL ANIVERSARIO
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS) 
        'Tipo que usa la FORMULA (NOMINA_VARIABLES)  
        'Tipo que usa la FORMULA (PERIODOS_NOMINADOS) 
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim oConceptosAnuales = mCONCEPTOSANUALES
            Dim concEX21 As CLS_CONCEPTO
            Dim montoexcento, minimo As Double

            Dim vACTUAL As String
            Dim vPORCENTAJE, v_f_PVaca As Integer
            Dim pDESDE, pHASTA As DateTime
            Dim vFIJAR_PERIODO As Boolean = False

            If oTrabajador.ClaveCompania.Trim = "003" And oTrabajador.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
            Else
                ' Same 15 × UMA or 15 × minimum wage ceiling as the other variants.
                minimo = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A hire date equal to Date.MinValue is treated as unset, and the registration
                ' date is used instead.
                Dim vFECHA_INGRESO As Date = IIf(oTrabajador.FechaIngreso = Date.MinValue, oTrabajador.FechaAlta, oTrabajador.FechaIngreso)
                ' A 29 February hire date becomes 28 February in non-leap years, so the
                ' anniversary text built next is a valid date.
                If oPeriodo.IsBisiesto = False And vFECHA_INGRESO.Day.ToString = "29" And vFECHA_INGRESO.Month.ToString = "2" Then
                    vFECHA_INGRESO = vFECHA_INGRESO.AddDays(-1)
                End If
                ' The anniversary in the fiscal year, written day first. It is later parsed with
                ' CDate, which follows the current culture, so it depends on a day-first culture.
                vACTUAL = vFECHA_INGRESO.Day.ToString & "/" & vFECHA_INGRESO.Month.ToString & "/" & oPeriodo.Ejercicio.ToString.Trim()
                ' "PA": the window is the period itself, and every period is eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    pDESDE = oPeriodo.FechaInicial
                    pHASTA = oPeriodo.FechaFinal
                    vFIJAR_PERIODO = True
                End If
                ' "IM" and "FM": the window is the whole accumulation month. Only the month's
                ' first period ("IM") or last period ("FM") is eligible. Any other frequency code
                ' leaves vFIJAR_PERIODO false, so no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    pDESDE = CDate("1/" & oPeriodo.MesAcumula & "/" & oPeriodo.Ejercicio)
                    pHASTA = CDate(oPeriodo.Dias_Mes & "/" & oPeriodo.MesAcumula & "/" & oPeriodo.Ejercicio)
                    If oPeriodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        vFIJAR_PERIODO = True
                    End If
                    If oPeriodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        vFIJAR_PERIODO = True
                    End If
                End If
                ' f_vaca is read as the number of vacation days, and the premium percentage is
                ' stored in an Integer.
                vPORCENTAJE = oTrabajador.f_vaca
                v_f_PVaca = oTrabajador.f_pvaca
                ' Pays only if the hire date is before the window and the anniversary falls inside
                ' it. Example: a hire on 10/03/2015 with a "PA" period from 01/03/2024 to
                ' 15/03/2024 qualifies, because 10/3/2024 lies within the window.
                If vFIJAR_PERIODO = True And vFECHA_INGRESO < pDESDE And pDESDE <= CDate(vACTUAL) And pHASTA >= CDate(vACTUAL) Then
                    'Menos dos meses de calculo mientras se cierra el periodo.
                    Dim anios As Double = Math.Truncate(CDec(DateDiff(DateInterval.Day, vFECHA_INGRESO, oPeriodo.FechaInicial.AddMonths(-2)) / 365))
                    'Inicia el concepto de acuerdo al PA
                    oConceptos("21").Total = (vPORCENTAJE * oTrabajador.SueldoDiario) * (v_f_PVaca / 100)
                    ' Example: 12 days × 500 × 25% gives 1500, and Cap1 keeps the 12 days.
                    oConceptos("21").Cap1 = vPORCENTAJE
                    If oTrabajador.ClaveCompania.Trim = "009" Then
                        ' Company "009" spreads the annual premium per day. For example, 1500 /
                        ' 365 ≈ 4.11, which is then multiplied by CDiasAco.
                        oConceptos("21").Cap3 = (oConceptos("21").Total) / 365
                        Dim CDiasAco As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(vFECHA_INGRESO.Day.ToString & "/" & vFECHA_INGRESO.Month.ToString & "/" & DateTime.Now.Year)) And (oPeriodo.FechaFinal >= CDate(vFECHA_INGRESO.Day.ToString & "/" & vFECHA_INGRESO.Month.ToString & "/" & DateTime.Now.Year))
                        oConceptos("21").Total = oConceptos("21").Cap3 * CDiasAco
                    End If
                    ' The remaining annual exemption is worked out exactly as in the proportional
                    ' variant: the full ceiling at year start, otherwise the ceiling minus the
                    ' accumulated EX21, clamped at zero.
                    If oConceptosAnuales Is Nothing = False Then
                        concEX21 = oConceptosAnuales("EX21")
                        If oPeriodo.IsAnioInicio = True Then
                            montoexcento = minimo
                        Else
                            If minimo.ToString.Trim = concEX21.AcumuladoAnual.ToString.Trim Then
                                montoexcento = 0
                            Else
                                montoexcento = minimo - concEX21.AcumuladoAnual
                            End If
                        End If
                        If montoexcento < 0 Then
                            montoexcento = 0
                        End If
                        ' The remainder caps the exempt part, and the rest of Total is taxable.
                        If montoexcento > oConceptos("21").Total Then
                            oConceptos("EX21").Total = oConceptos("21").Total
                            oConceptos("21").Exento = oConceptos("21").Total
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        ElseIf montoexcento > 0 Then
                            oConceptos("EX21").Total = montoexcento
                            oConceptos("21").Exento = montoexcento
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        ElseIf montoexcento = 0 Then
                            oConceptos("EX21").Total = 0
                            oConceptos("21").Exento = 0
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        End If
                    Else
                        If minimo > oConceptos("21").Total And oConceptos("21").Total > 0 Then
                            oConceptos("EX21").Total = minimo
                            oConceptos("PGR1").Total += (oConceptos("21").Total - minimo)
                            oConceptos("21").Exento = minimo
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        Else
                            oConceptos("EX21").Total = oConceptos("21").Total
                            oConceptos("21").Exento = oConceptos("21").Total
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        End If
                    End If
                End If
                ' This runs whether or not the anniversary branch ran, so EX21's current Total is
                ' always added to EXEN.
                oConceptos("EXEN").Total += oConceptos("EX21").Total
            End If
        Catch ex As Exception
            ' Only reports the error. Values set before the failure remain.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    :PRIMA VACACIONAL CAPTURADA
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (NOMINA_VARIABLES) 
        'Tipo que usa la FORMULA (PERIODOS_NOMINADOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim oConceptosAnuales = mCONCEPTOSANUALES
            Dim minimo As Double = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' CAPTURADAS
            If oConceptos("21").Capturado = True Then
                If oConceptos("21").Cap1 <> 0 Then
                    ' The worker's premium percentage is stored in Cap2, so the captured days in
                    ' Cap1 are always priced with f_pvaca. For example, 10 × 500 × 25% gives 1250.
                    oConceptos("21").Cap2 = oTrabajador.f_pvaca
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oConceptos("21").Cap2 / 100)
                Else
                    ' Without days, Cap3 is read as a fixed amount. If the concept is not
                    ' captured, Total keeps its prior value.
                    oConceptos("21").Total = oConceptos("21").Cap3
                End If
            End If
            Dim concEX21 As CLS_CONCEPTO
            Dim montoexcento As Double
            ' Uses the same annual remainder as the other variants, except that the difference is
            ' taken directly, with no text comparison. It is then clamped at zero.
            If oConceptosAnuales Is Nothing = False Then
                concEX21 = oConceptosAnuales("EX21")
                If oPeriodo.IsAnioInicio = True Then
                    montoexcento = minimo
                Else
                    montoexcento = minimo - concEX21.AcumuladoAnual
                End If
                If montoexcento < 0 Then
                    montoexcento = 0
                End If
                ' The exemption is split as in the proportional variant: the full Total when it
                ' fits in the remainder, otherwise the remainder.
                If montoexcento > oConceptos("21").Total Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                ElseIf montoexcento > 0 Then
                    oConceptos("EX21").Total = montoexcento
                    oConceptos("21").Exento = montoexcento
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = 0
                    oConceptos("21").Exento = 0
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            Else
                ' Without annual data the ceiling is applied to this call alone.
                If minimo > oConceptos("21").Total And oConceptos("21").Total > 0 Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("PGR1").Total += (oConceptos("21").Total - minimo)
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = minimo
                    oConceptos("21").Exento = minimo
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            End If
            'Exclusiones Para el calculo
            oConceptos("EXEN").Total += oConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    :PRIMA VACACIONAL EJERCICIO ANTERIOR
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            ' CAPTURADAS
            If oConceptos("21A").Capturado = True Then
                ' Cap1 is taken as the amount directly. When not captured, Total keeps its prior
                ' value.
                oConceptos("21A").Total = oConceptos("21A").Cap1
            End If
            ' DIAS BASES PARA CALCULO DE PROYECTOS
            oConceptos("PGR1").Total += oConceptos("21A").Total
            ' Prior-year premium is fully taxable here.
            oConceptos("21A").Exento = 0
            oConceptos("21A").Gravado = oConceptos("21A").Total - oConceptos("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    :PREMIO POR PRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (NOMINA_VARIABLES)
        Try
            Dim oConceptos = mCONCEPTOS
            ' The first non-zero capture among Cap1, Cap2 and Cap3 wins, and the Capturado flag is
            ' not checked. With all three zero, Total keeps its prior value.
            If oConceptos("22").Cap1 <> 0 Then
                oConceptos("22").Total = oConceptos("22").Cap1
            ElseIf oConceptos("22").Cap2 <> 0 Then
                oConceptos("22").Total = oConceptos("22").Cap2
            ElseIf oConceptos("22").Cap3 <> 0 Then
                oConceptos("22").Total = oConceptos("22").Cap3
            End If
            ' DIAS BASES PARA CALCULO DE PROYECTOS EXENTO
            oConceptos("PGR1").Total += oConceptos("22").Total
            ' No exempt part; Gravado equals Total.
            oConceptos("22").Exento = 0
            oConceptos("22").Gravado = oConceptos("22").Total - oConceptos("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    : GRATIFICACION 10 MAYO
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            ' Only a captured Cap1 sets the amount. Otherwise the existing Total is still added to
            ' PGR1.
            If oConceptos("23").Capturado = True Then
                oConceptos("23").Total = oConceptos("23").Cap1
            End If
            ' DIAS BASES PARA CALCULO DE PROYECTOS EXENTO
            oConceptos("PGR1").Total += oConceptos("23").Total
            oConceptos("23").Exento = 0
            oConceptos("23").Gravado = oConceptos("23").Total - oConceptos("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    : DESCUENTO POR PAGO EN EXCESO
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (NOMINA_VARIABLES)
        Try
            Dim oConceptos = mCONCEPTOS
            If oConceptos("24").Capturado = True Then
                ' The captured amount is stored negated. For example, a Cap1 of 250 becomes a
                ' Total of −250, and Gravado is also −250. Unlike most concepts here, it is not
                ' added to PGR1.
                oConceptos("24").Total = oConceptos("24").Cap1 * (-1)
            End If
            oConceptos("24").Exento = 0
            oConceptos("24").Gravado = oConceptos("24").Total - oConceptos("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    :INCENTIVO
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Tipo que usa la FORMULA (CONCEPTOS)
        'Tipo que usa la FORMULA (NOMINA_VARIABLES)
        Try
            Dim oConceptos = mCONCEPTOS
            ' Same precedence as the productivity bonus: the first non-zero value among Cap1, Cap2
            ' and Cap3. All zero leaves Total unchanged.
            If oConceptos("25").Cap1 <> 0 Then
                oConceptos("25").Total = oConceptos("25").Cap1
            ElseIf oConceptos("25").Cap2 <> 0 Then
                oConceptos("25").Total = oConceptos("25").Cap2
            ElseIf oConceptos("25").Cap3 <> 0 Then
                oConceptos("25").Total = oConceptos("25").Cap3
            End If
            ' DIAS BASES PARA CALCULO DE PROYECTOS
            oConceptos("PGR1").Total += oConceptos("25").Total
            ' Fully taxable, like the other fixed-amount perceptions.
            oConceptos("25").Exento = 0
            oConceptos("25").Gravado = oConceptos("25").Total - oConceptos("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    '********  ESTADOS UNIDOS MEXICANOS
    '********  NOMBRE    : AYUDA RENTA
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oPeriodo = mPERIODO
            Dim oTrabajador = mTRABAJADOR
            ' Days in the month of the period's start date. They are the divisor for workers who
            ' are neither company "008" nor category "C".
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            Dim TotalDiasPagados As Double
            ' Paid days are working days, vacation days, SEPD and pending days, minus the DIASF,
            ' DIASP and DIASS days. For example, 15 + 0 + 0 + 0 − 1 = 14.
            TotalDiasPagados = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("SEPD").Total + oConceptos("DPEND").Total
            TotalDiasPagados = TotalDiasPagados - (oConceptos("DIASF").Total + oConceptos("DIASP").Total + oConceptos("DIASS").Total)

            If oConceptos("27").Capturado = True Then
                ' Cap1 is a monthly amount prorated by paid days. Company "008" divides by 30;
                ' category "C" divides by 15; everyone else divides by the calendar days of the
                ' month. Example: 3000 with 15 paid days gives 1500 for "008", 3000 for category
                ' "C" and about 1451.61 in a 31-day month.
                If oTrabajador.ClaveCompania.Trim = "008" Then
                    oConceptos("27").Total = (oConceptos("27").Cap1 / 30) * TotalDiasPagados
                ElseIf oTrabajador.CategoriaFactor.Trim = "C" Then
                    oConceptos("27").Total = (oConceptos("27").Cap1 / 15) * TotalDiasPagados
                Else
                    oConceptos("27").Total = (oConceptos("27").Cap1 / DiasMes) * TotalDiasPagados
                End If
            End If
            ' Added to PGR1 even when not captured, using whatever Total already holds.
            oConceptos("PGR1").Total += oConceptos("27").Total
            oConceptos("27").Exento = 0
            oConceptos("27").Gravado = oConceptos("27").Total - oConceptos("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
