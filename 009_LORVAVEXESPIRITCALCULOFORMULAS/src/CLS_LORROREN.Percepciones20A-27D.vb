' Calculates several payroll earnings and one deduction for one worker in one period, each method
' reading capture fields and earlier results from the mCONCEPTOS collection by code string and
' writing back Total, Exento and Gravado. Order matters: p_20A fills concept 21's Cap1 and marks
' it Capturado, and the proportional vacation-premium path reads the totals of 20 and 20A, so
' those run first. Concept 21's premium goes through a dispatcher that picks a proportional,
' anniversary or captured rule from gPARAMS02, then caps the tax-exempt part at 15 daily units
' less what the year has used. Several methods add into the shared running totals PGR1 and EXEN,
' so each should run once per calculation. Any exception is shown in a message box and swallowed,
' leaving whatever was already written.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime

#End Region

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

#Region "Percepción VACACIONES PROPORCIONADOS"
    ''' <summary>
    ''' Prorates vacation pay: looks up the vacation days for the worker's type and seniority, turns
    ''' them into a per-day ratio, and multiplies by the day counts DNOM and DPEND (plus an optional
    ''' extra day) and the daily salary. The whole amount is taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Days in the month that holds the period's start date, such as 31 for a
                        ' start date in a 31-day month; this is used only to test for 31-day
                        ' months.
                        Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        Dim Bono_Seguridad As Integer = 0
                        ' Inside the innermost With, .Categoria and .IsMesFin resolve against
                        ' mPERIODO. When all five tests pass, one extra day is added to the day
                        ' count at the 20A total. VB's And does not short-circuit, so every test
                        ' is evaluated.
                        If dias_mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            Bono_Seguridad = 1
                        End If

                        ' Completed years of service, and then adds 1. A hire in December 2020
                        ' with a period ending in January 2023 gives 2 + 1 = 3.
                        Dim anos_laborados_completos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' DataTable.Select filter on worker type and seniority; the seniority is
                        ' joined in as quoted text. Only the first matching row is read.
                        Dim drTipoIntegracion() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anos_laborados_completos & "'")
                        Dim Porcentaje_PrimaVac As Double = 0
                        ' With no matching row the ratio stays 0, so both 21's Cap1 and 20A's
                        ' Total become 0.
                        If drTipoIntegracion.Length > 0 Then
                            Dim dias_vacaciones As Integer = drTipoIntegracion(0)("dias_vacaciones")
                            Dim porcentaje_prima As Double = drTipoIntegracion(0)("porcentaje_prima")
                            Porcentaje_PrimaVac = dias_vacaciones / 365
                        End If
                        ' Setting Cap1 and Capturado here makes p_21_PRIMA_VACACIONAL_ take its
                        ' captured branch, computing 21's Total as this ratio times SueldoDiario
                        ' times f_pvaca/100.
                        mCONCEPTOS.Item("21").Cap1 = Porcentaje_PrimaVac
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = Porcentaje_PrimaVac
                        ' Example: 12 vacation days give a ratio of 12/365 ≈ 0.032877; with DNOM
                        ' 15, DPEND 0, the extra day 1 and a daily salary of 300, the total is
                        ' 0.032877 × 16 × 300 ≈ 157.81.
                        mCONCEPTOS.Item("20A").Total = Porcentaje_PrimaVac * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + Bono_Seguridad) * (mTRABAJADOR.SueldoDiario)
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' The function has no declared return type and returns Nothing, whether or not it
            ' fails; concepts set before the failure keep their new values.
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Percepción PRIMA VACACIONAL"
    ''' <summary>
    ''' Entry point for concept 21. A captured premium is priced here against the 15-unit exempt cap
    ''' alone, with no annual accumulation. Otherwise the calculation is passed to one of three
    ''' methods chosen by gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' Exempt ceiling is 15 times either UMA_Diario or SalarioMinimoDf,
                            ' chosen by the concept's Exento_UMA flag; with a daily value of 100
                            ' the ceiling is 1500.
                            Dim mEXENTO_Diario As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' Cap1 is taken as a day count: 6 days × 300 salary × 25/100 gives
                            ' 450. If Cap1 is 0, Cap2 is used as a fixed amount, and if both are 0
                            ' the total is 0.
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If

                                ' EX21 is cleared first, so a zero premium leaves no exempt amount
                                ' from an earlier run.
                                mCONCEPTOS.Item("EX21").Total = 0
                                If mCONCEPTOS.Item("21").Total <> 0 Then
                                    If mEXENTO_Diario > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - mEXENTO_Diario
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mEXENTO_Diario
                                        mCONCEPTOS.Item("21").Exento = mEXENTO_Diario
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If


                            Else

                                ' Only "P", "A" and "C" are handled; any other value leaves
                                ' concept 21 as it was.
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)


                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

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
    ''' Prices concept 21 as a percentage of the vacation pay already in 20 and 20A, or from
    ''' captured values, then splits it into exempt and taxable parts. When annual concepts are
    ''' given, the exemption is what remains of the yearly cap. Otherwise the 15-unit cap alone is
    ''' used. The exempt part is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mEXENTO_Diario As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim mEXENTO_Anual As Double
                            Dim mEXENTO_Calculado As Double
                            Dim EXANUAL As CLS_CONCEPTO

                            If mCONCEPTOS.Item("21").Capturado Then
                                'Precepcion capturada
                                'Calcula la prima vacacional
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' Cap3 is read as a percentage of the vacation pay: 20 and 20A
                                    ' totaling 2000 with Cap3 25 give 500.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)

                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                            Else
                                'Si no fue capturada la prima vacacional, se calculan los dias vacaciones de acuerdo al numero de dias laborados
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' Cap1 records the sum of the Cap1 values of 20 and 20A; for 20A
                                ' that is the ratio stored by p_20A_VacacionesProporcionNom.
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            ' With annual concepts, the exemption still available is the cap minus
                            ' EX21's AcumuladoAnual, except in the first period of the year, where
                            ' the full cap applies.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                'Calculando el exento del concepto 21 
                                EXANUAL = mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    mEXENTO_Calculado = mEXENTO_Diario
                                Else
                                    ' Compares the text forms of the two numbers; when they match,
                                    ' the remaining exemption is 0, the same as subtracting equal
                                    ' values.
                                    If mEXENTO_Diario.ToString() = EXANUAL.AcumuladoAnual.ToString() Then 'MONTO EXENTO DIARIO = EXENTO ACUM ANUAL
                                        mEXENTO_Calculado = 0
                                    Else
                                        mEXENTO_Calculado = mEXENTO_Diario - EXANUAL.AcumuladoAnual
                                    End If
                                End If

                                ' A year that has already used more than the cap would give a
                                ' negative remainder; it is clamped to 0 so nothing is exempted.
                                If mEXENTO_Calculado < 0 Then
                                    mEXENTO_Calculado = 0
                                End If

                                ' Example with 900 of exemption left: a total of 450 is fully
                                ' exempt; a total of 1200 gets 900 exempt and 300 taxable; with 0
                                ' left, the whole total is taxable.
                                If mEXENTO_Calculado > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf mEXENTO_Calculado > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mEXENTO_Calculado
                                    mCONCEPTOS.Item("21").Exento = mEXENTO_Calculado
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                'CALCULO SIN PARAMETROS DEL EXENTO ANUAL
                                'MONTO EXENTO DIARIO * 15
                                'Calculando el exento del concepto 21
                                If mEXENTO_Diario > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - mEXENTO_Diario
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    ' This branch runs when the total is at or above the cap, or
                                    ' is not positive, and records the full cap as exempt: a total
                                    ' of 2000 with a cap of 1500 gives 1500 exempt and 500
                                    ' taxable.
                                    mCONCEPTOS.Item("EX21").Total = mEXENTO_Diario
                                    mCONCEPTOS.Item("21").Exento = mEXENTO_Diario
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If

                            End If

                            ' Running total across concepts, so running this method twice in one
                            ' calculation would count EX21 twice.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the pay window that contains the worker's hiring anniversary, using
    ''' the worker's f_vaca days and f_pvaca percentage. One company and category combination is
    ''' sent to the proportional rule instead. The exemption uses the same annual or 15-unit cap
    ''' logic as the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim An_ejercicio As Integer = 0
        Dim MAes_ejercicio As Integer = 0
        Dim mTotalDiasMes As Double

        Dim mEXENTO_Calculado As Double
        Dim mEXENTO_Diario As Double
        Dim mEXENTO_Anual As Double
        Dim mMes As Integer
        Dim mAnio As Integer
        Dim Dias_vac As Integer
        Dim Perc_vac As Integer
        Dim CMPY_vac As String
        Dim mFechaPerInicial = ""
        Dim mFechaPerFinal = ""
        Dim unpago_periodo As Boolean = False
        Dim EXANUAL As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES


                            ' This path returns after the proportional method, which already adds
                            ' to EXEN itself; the EXEN addition below sits in the Else, so it is
                            ' not counted twice.
                            If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                mEXENTO_Diario = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                                ' An unset FechaIngreso equals the default Date value, and in that
                                ' case FechaAlta is used as the anniversary base.
                                Dim mFechaAlta As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                                ' A 29 February start date is moved to the 28th when IsBisiesto is
                                ' false, so the anniversary string below forms a real date.
                                If Not mPERIODO.IsBisiesto And mFechaAlta.Day.ToString() = "29" And mFechaAlta.Month.ToString() = "2" Then
                                    mFechaAlta = mFechaAlta.AddDays(-1)
                                End If

                                ' Anniversary in the period's fiscal year as day/month/year text;
                                ' CDate parses it with the current culture, so a day-first date
                                ' culture is assumed.
                                Dim mAnioCalculoPrimaVac As String = mFechaAlta.Day.ToString() & "/" & mFechaAlta.Month.ToString() & "/" & mPERIODO.Ejercicio.ToString().Trim()
                                Dim mPeriodo_Inicial As Date
                                Dim mPeriodo_final As Date

                                ''Verificando si el trabajador genera la prima vacacional en el pago seleccionado
                                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                                    mPeriodo_Inicial = mPERIODO.FechaInicial
                                    mPeriodo_final = mPERIODO.FechaFinal
                                    unpago_periodo = True
                                End If

                                ' "IM" and "FM" widen the window to the whole accumulation month,
                                ' from day 1 to Dias_Mes. Payment happens only in the month's
                                ' first period for "IM" or its last for "FM". Example: MesAcumula
                                ' 3 with Dias_Mes 31 gives a window from 1/3 to 31/3.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                    mPeriodo_Inicial = CDate("1" & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                                    mPeriodo_final = CDate(CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))

                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                                        unpago_periodo = True
                                    End If

                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                        unpago_periodo = True
                                    End If

                                End If

                                ' Perc_vac is Integer, so a fractional f_pvaca is rounded when
                                ' assigned.
                                An_ejercicio = mTRABAJADOR.f_vaca
                                Perc_vac = mTRABAJADOR.f_pvaca

                                Dim DiasLaborados As Double
                                Dim antiguedad As Integer
                                ' Pays only when the period is eligible, the start date is before
                                ' the window, and the anniversary falls inside it. A start on 15/3
                                ' of an earlier year with a 1/3–31/3 window pays; a start inside
                                ' the window itself does not.
                                If unpago_periodo = True And mFechaAlta < mPeriodo_Inicial And mPeriodo_Inicial <= CDate(mAnioCalculoPrimaVac) _
                                    And mPeriodo_final >= CDate(mAnioCalculoPrimaVac) Then
                                    DiasLaborados = DateDiff(DateInterval.Day, mFechaAlta, mPERIODO.FechaInicial.AddMonths(-2))
                                    antiguedad = Math.Truncate(DiasLaborados / 365)


                                    ' Example: 12 days × 300 salary × 25/100 = 900. VB's / is
                                    ' floating-point division, so 25/100 is 0.25, not 0.
                                    mCONCEPTOS.Item("21").Total = An_ejercicio * mTRABAJADOR.SueldoDiario * (Perc_vac / 100)
                                    mCONCEPTOS.Item("21").Cap1 = An_ejercicio

                                    ' Same exemption split as the proportional method, except that
                                    ' the text comparison also trims both sides.
                                    If Not mCONCEPTOSANUALES Is Nothing Then
                                        'Calculando el exento del concepto 21 
                                        EXANUAL = mCONCEPTOSANUALES("EX21")
                                        If mPERIODO.IsAnioInicio Then
                                            mEXENTO_Calculado = mEXENTO_Diario
                                        Else
                                            If mEXENTO_Diario.ToString().Trim() = EXANUAL.AcumuladoAnual.ToString().Trim() Then 'MONTO EXENTO DIARIO = EXENTO ACUM ANUAL
                                                mEXENTO_Calculado = 0
                                            Else
                                                mEXENTO_Calculado = mEXENTO_Diario - EXANUAL.AcumuladoAnual
                                            End If
                                        End If

                                        If mEXENTO_Calculado < 0 Then
                                            mEXENTO_Calculado = 0
                                        End If

                                        If mEXENTO_Calculado > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf mEXENTO_Calculado > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = mEXENTO_Calculado
                                            mCONCEPTOS.Item("21").Exento = mEXENTO_Calculado
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf mEXENTO_Calculado = 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    Else
                                        'CALCULO SIN PARAMETROS DEL EXENTO ANUAL
                                        'MONTO EXENTO DIARIO * 15
                                        'Calculando el exento del concepto 21
                                        If mEXENTO_Diario > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - mEXENTO_Diario
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        Else
                                            mCONCEPTOS.Item("EX21").Total = mEXENTO_Diario
                                            mCONCEPTOS.Item("21").Exento = mEXENTO_Diario
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If

                                    End If

                                End If

                                ' Outside the anniversary window, 21 and EX21 keep whatever they
                                ' held before, and EX21's total is still added to EXEN here.
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                            End If
                        End With

                    End With
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices a captured premium, either from days in Cap1 at the worker's f_pvaca or as the fixed
    ''' amount Cap3, then applies the exemption split. A premium that was not captured keeps its
    ''' existing total, and the split still runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mEXENTO_Calculado As Double
        Dim mEXENTO_Diario As Double
        Dim mEXENTO_Anual As Double


        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim EXANUAL As CLS_CONCEPTO
                            ' The exempt ceiling is chosen the same way as in the other premium
                            ' methods.
                            mEXENTO_Diario = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            'Si la prima vacacional fue capturada o es Prima Vacacional proporcional entonces
                            'verificamos si el importe de la prima vacacional fue capturado y le calculamos el Exento
                            If mCONCEPTOS.Item("21").Capturado Then
                                ' Cap2 is overwritten with the worker's f_pvaca and then used as
                                ' the percentage, so any value captured in Cap2 is lost.
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    ' With Cap1 at 0, Cap3 is taken as the premium amount, even
                                    ' when it is 0.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If

                            End If

                            ' Unlike the other two methods, there is no text-equality check; the
                            ' remainder is always cap minus the year's accumulated EX21, clamped
                            ' at 0.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                'Calculando el exento del concepto 21
                                EXANUAL = mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    mEXENTO_Calculado = mEXENTO_Diario
                                Else
                                    ' Example: a cap of 1500 with 600 already exempt this year
                                    ' leaves 900.
                                    mEXENTO_Calculado = mEXENTO_Diario - EXANUAL.AcumuladoAnual
                                End If

                                If mEXENTO_Calculado < 0 Then
                                    mEXENTO_Calculado = 0
                                End If

                                If mEXENTO_Calculado > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf mEXENTO_Calculado > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mEXENTO_Calculado
                                    mCONCEPTOS.Item("21").Exento = mEXENTO_Calculado
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                'CALCULO SIN PARAMETROS DEL EXENTO ANUAL
                                'MONTO EXENTO DIARIO * 15
                                'Calculando el exento del concepto 21
                                If mEXENTO_Diario > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - mEXENTO_Diario
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mEXENTO_Diario
                                    mCONCEPTOS.Item("21").Exento = mEXENTO_Diario
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If

                            End If

                            ' Adds to the shared EXEN total; each call adds once.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Percepción Vacaciones Ejercicio Anterior"
    ''' <summary>
    ''' Previous-year vacation pay: a captured Cap1 becomes the total, which is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total keeps its prior value, and that value is
                ' still added to PGR1.
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21A").Total
                mCONCEPTOS.Item("21A").Exento = 0
                mCONCEPTOS.Item("21A").Gravado = mCONCEPTOS.Item("21A").Total - mCONCEPTOS.Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Percepción Premio de Productividad"
    ''' <summary>
    ''' Productivity bonus taken from the first non-zero of Cap1, Cap2 and Cap3; it is fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Priority is Cap1, then Cap2, then Cap3: Cap1 0 and Cap2 500 give 500. If all
                ' three are 0, Total is left unchanged.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2()
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3()
                End If

                ' PGR1 is a running sum, so each call adds this concept once more.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("22").Total
                mCONCEPTOS.Item("22").Exento = 0
                mCONCEPTOS.Item("22").Gravado = mCONCEPTOS.Item("22").Total - mCONCEPTOS.Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Percepción Gratificación 10 de Mayo"
    ''' <summary>
    ''' Fixed captured bonus: Cap1 becomes the total when the concept is captured, and it is fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without capture, the existing Total is kept and still added to PGR1.
                If mCONCEPTOS.Item("23").Capturado Then
                    mCONCEPTOS.Item("23").Total = mCONCEPTOS.Item("23").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("23").Total
                mCONCEPTOS.Item("23").Exento = 0
                mCONCEPTOS.Item("23").Gravado = mCONCEPTOS.Item("23").Total - mCONCEPTOS.Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Descuento Pago en exceso"
    ''' <summary>
    ''' Overpayment deduction: the captured Cap1 is stored as a negative total, and unlike the
    ''' earnings it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    ' Example: Cap1 250 gives a Total of −250.
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                ' Gravado equals the negative total, since Exento is 0.
                mCONCEPTOS.Item("24").Exento = 0
                mCONCEPTOS.Item("24").Gravado = mCONCEPTOS.Item("24").Total - mCONCEPTOS.Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Percepción de Incentivo"
    ''' <summary>
    ''' Incentive with the same Cap1, Cap2, Cap3 priority as concept 22; fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If every capture field is 0, the previous Total is kept.
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2()
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3()
                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("25").Total
                mCONCEPTOS.Item("25").Exento = 0
                mCONCEPTOS.Item("25").Gravado = mCONCEPTOS.Item("25").Total - mCONCEPTOS.Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Percepción de Ayuda renta"
    ''' <summary>
    ''' Rent aid: a captured monthly amount Cap1 is prorated by the days worked. The divisor is 30,
    ''' 15 or the days in the month, chosen by company and category; the result is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim DiasLaborados As Double
                        ' Days in the month of the period's start date, used as the divisor for
                        ' workers who are neither in company "008" nor in category "C".
                        Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' Days worked is DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS.
                        ' Example: 15 + 0 + 0 + 0 − 2 gives 13.
                        DiasLaborados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        DiasLaborados -= mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total

                        If mCONCEPTOS.Item("27").Capturado Then
                            ' The leading dot binds to the innermost With, mTRABAJADOR. Example:
                            ' Cap1 3000 over 15 days gives 1500 with divisor 30, and 3000/31 × 15
                            ' ≈ 1451.61 in a 31-day month.
                            If .ClaveCompania.Trim() = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * DiasLaborados
                            Else
                                If .CategoriaFactor.Trim() = "C" Then
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * DiasLaborados
                                Else
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / dias_mes) * DiasLaborados
                                End If
                            End If
                        End If

                        ' Without capture, the existing Total is still added to PGR1.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Percepción de Ayuda gasolina/punto"
    ''' <summary>
    ''' Fuel aid: a captured Cap1 becomes the total, which is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' Added to PGR1 even when the concept is not captured, using the Total it already
                ' holds.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27B").Total
                mCONCEPTOS.Item("27B").Exento = 0
                mCONCEPTOS.Item("27B").Gravado = mCONCEPTOS.Item("27B").Total - mCONCEPTOS.Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Percepción de Ayuda de transporte"
    ''' <summary>
    ''' Transport aid pays 18 for each day by which the DAUS count falls short of 13. A captured
    ''' Cap1 replaces that amount, and worker type "CEN" gets 0 unless captured. It is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DiasLaborados As Double
                Const cantidad_dias_trabajados_mes_minimo As Integer = 13
                Dim Ayuda_Transporte_Laborados As Integer
                Const Ayuda_transporte As Integer = 18 'Definido como constante
                ' DAUS is capped at 13, so the shortfall below never goes negative.
                DiasLaborados = IIf(.Item("DAUS").Total > 13, 13, .Item("DAUS").Total)
                ' Assigning to Integer rounds half to even: DAUS 2.5 gives 13 − 2.5 = 10.5, stored
                ' as 10.
                Ayuda_Transporte_Laborados = cantidad_dias_trabajados_mes_minimo - DiasLaborados

                ' Reset first, so an uncaptured "CEN" worker ends with 0 rather than an earlier
                ' value.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                ElseIf mTRABAJADOR.TipoTrabajador.Trim() <> "CEN" Then
                    ' Example: DAUS 4 gives 9 days × 18 = 162; DAUS 13 or more gives 0.
                    .Item("27D").Total = Ayuda_transporte * Ayuda_Transporte_Laborados
                End If
                ' Fully taxable: Gravado equals Total.
                .Item("27D").Exento = 0
                .Item("27D").Gravado = mCONCEPTOS.Item("27D").Total - mCONCEPTOS.Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
