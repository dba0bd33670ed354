' Computes payroll perception concepts 20 through 27 (vacations, vacation premium and its
' variants, productivity prize, bonus, overpayment discount, incentive and rent aid). Each routine
' works on a worker, a period and a concept collection keyed by concept code: it sets a concept's
' Total, splits it into Exento and Gravado, and usually adds the taxable amount to the PGR1
' accumulator. The vacation premium routines also cap the exempt part, record it in EX21 and add
' it to EXEN. Order matters: p_20A sets concept 21's captured days, and the proportional premium
' reads the totals of 20 and 20A, so both must run before concept 21. Every routine catches its
' own exceptions, shows the message in a dialog and returns, leaving any concepts it already wrote
' in place.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports LORVAVEX.ESPIRIT.CONCEPTOS.PAQUETERIA
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MODELO
Imports Microsoft.VisualBasic
Imports System
Imports System.Data

Partial Public Class CLS_DRATEREL_514 : Implements I_FORMULARIO

    ''' <summary>
    ''' Computes regular vacation pay and adds it in full to PGR1 as taxable. When captured, a
    ''' nonzero Cap1 is read as days and a zero Cap1 makes Cap2 the amount. When not captured, the
    ''' day count comes from DVAC. Example: 6 captured days at a daily wage of 400 give a Total of
    ''' 2400.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside the nested With blocks, the unqualified .Item refers to mCONCEPTOS,
                    ' the innermost block.
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC so later concepts that read
                            ' vacation days see the same count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' A zero Cap1 means Cap2 already holds the amount, so it is used as-is
                            ' with no wage multiplication.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If nothing was captured and DVAC holds no positive days, Total keeps
                        ' whatever value it had on entry. That value is still added to PGR1 below.
                        If .Item("DVAC").Total > 0.0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' PGR1 is a running sum shared by the perception routines, so each call adds
                    ' to it and never resets it.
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
    ''' Computes proportional vacation pay for the pay run and sets concept 21 as captured, with the
    ''' same day factor in its Cap1. Because of that, a later p_21 call takes its captured branch.
    ''' The factor comes from the integration table row that matches the worker type and the
    ''' seniority year.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim vDiasAnio As Integer
                        ' Despite the variable name, this is the number of days in the month of
                        ' the period's start date, used only to test for a 31-day month.
                        vDiasAnio = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim vDiasPrimaVacacional As Integer
                        vDiasPrimaVacacional = 0
                        ' One extra day is added only in a 31-day month, in a period whose
                        ' Categoria starts with Q, at month end, for a worker type starting with
                        ' C, when PagoConfianza is on. Categoria and IsMesFin resolve to mPERIODO,
                        ' the innermost With.
                        If vDiasAnio = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            vDiasPrimaVacacional = 1
                        End If
                        Dim VANTIGUEDAD As Integer
                        ' Completed years, plus one so the first year counts as 1. Example: hired
                        ' 15/3/2019 with a period ending 30/6/2023 gives 5.
                        VANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' DataTable.Select filter. Single quotes in the worker type are doubled so
                        ' the filter expression parses. The seniority value is compared as a
                        ' quoted string.
                        Dim rsTINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & (mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''")) & "' AND antiguedad = '" & VANTIGUEDAD & "'")
                        Dim vPrima As Double
                        vPrima = 0
                        ' With no matching row, the factor stays 0, so 20A's Total is 0 and
                        ' concept 21 is still marked captured with a zero Cap1.
                        If rsTINTEGRACION.Length > 0 Then
                            Dim vDias As Integer
                            vDias = rsTINTEGRACION(0).Item("dias_vacaciones")
                            vPrima = rsTINTEGRACION(0).Item("porcentaje_prima")
                            ' The value kept in vPrima is the row's vacation days divided by 365.
                            ' Example: 12 days give about 0.0329 per day worked.
                            vPrima = vDias / 365
                        End If
                        mCONCEPTOS.Item("21").Cap1 = vPrima
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = vPrima
                        ' Factor times (payroll days + pending days + the extra day) times the
                        ' daily wage. Example: 0.0329 × (15 + 0 + 1) × 400 ≈ 210.4. The amount is
                        ' fully taxable and is not added to PGR1 here.
                        mCONCEPTOS.Item("20A").Total = vPrima * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + vDiasPrimaVacacional) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). Captured values are priced directly.
    ''' Otherwise the work goes to the aniversario, proportional or captured routine, chosen by
    ''' company key, category factor and the TipoPrimaVacacional parameter.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim vExento As Double
                            ' The exempt cap is 15 daily units, either UMA or the minimum wage
                            ' depending on the concept's Exento_UMA flag. Example: a daily unit of
                            ' 100 gives a cap of 1500.
                            vExento = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado = True Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Days × daily wage × premium percentage. Example: 10 days ×
                                    ' 400 × 25/100 = 1000.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                Else
                                    If mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                    Else
                                        mCONCEPTOS.Item("21").Total = 0
                                    End If
                                End If
                                mCONCEPTOS.Item("EX21").Total = 0
                                ' In this captured branch the exempt part is compared only to the
                                ' per-period cap, with no annual accumulation, and EXEN is not
                                ' updated.
                                If mCONCEPTOS.Item("21").Total <> 0 Then
                                    ' When the cap exceeds the premium, the whole premium is
                                    ' exempt and the taxable part is 0.
                                    If vExento > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vExento
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        ' Otherwise exactly the cap is exempt and the rest is
                                        ' taxable. Example: premium 2000 and cap 1500 give 1500
                                        ' exempt and 500 taxed.
                                        mCONCEPTOS.Item("EX21").Total = vExento
                                        mCONCEPTOS.Item("21").Exento = vExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            Else
                                ' Company 003 runs the aniversario routine only for category
                                ' factor C. Other 003 workers get no premium through this path.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    ' For every other company the global parameter chooses the
                                    ' method: P proportional, A anniversary, C captured. Any other
                                    ' value computes nothing.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    Else
                                        If gPARAMS02.TipoPrimaVacacional = "A" Then
                                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Else
                                            If gPARAMS02.TipoPrimaVacacional = "C" Then
                                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                            End If
                                        End If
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
    ''' Vacation premium as a percentage of the vacation pay in concepts 20 and 20A. When annual
    ''' concepts are supplied, the exempt cap is reduced by the exempt amount already accumulated in
    ''' the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim vExento As Double
                            Dim vAnual As CLS_CONCEPTO
                            Dim vExentoAnual As Double
                            vExento = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' Captured inputs are checked in priority order: Cap1 days, then a
                            ' Cap2 amount, then a Cap3 percentage of the 20 and 20A totals. If all
                            ' three are zero the result is 0.
                            If mCONCEPTOS.Item("21").Capturado = True Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                Else
                                    If mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                    Else
                                        If mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                            mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                        Else
                                            mCONCEPTOS.Item("21").Total = 0
                                        End If
                                    End If
                                End If
                            Else
                                ' Not captured: premium = (20 + 20A totals) × f_pvaca/100.
                                ' Example: (2400 + 210) × 25/100 = 652.5. Cap1 records the
                                ' combined day counts.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                ' The innermost With is mCONCEPTOSANUALES, so this reads EX21 from
                                ' the annual collection, whose AcumuladoAnual is the exempt amount
                                ' already granted this year.
                                vAnual = .Item("EX21")
                                ' At the first period of the year the full cap is available,
                                ' whatever the annual accumulator holds.
                                If mPERIODO.IsAnioInicio Then
                                    vExentoAnual = vExento
                                Else
                                    ' The values are compared as text, so only an exact textual
                                    ' match forces 0. Any other difference falls to the
                                    ' subtraction below.
                                    If vExento.ToString() = vAnual.AcumuladoAnual.ToString() Then
                                        vExentoAnual = 0
                                    Else
                                        ' Remaining annual cap. Example: cap 1500 and 600 already
                                        ' exempt leave 900.
                                        vExentoAnual = vExento - vAnual.AcumuladoAnual
                                    End If
                                End If

                                ' An accumulator above the cap would give a negative remainder, so
                                ' it is floored at 0 and the premium becomes fully taxable.
                                If vExentoAnual < 0 Then vExentoAnual = 0

                                ' The premium is fully exempt when the remaining cap exceeds it.
                                ' Otherwise up to the remaining cap is exempt. Example: remaining
                                ' 900 and premium 2000 give 900 exempt and 1100 taxed.
                                If vExentoAnual > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf vExentoAnual > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = vExentoAnual
                                    mCONCEPTOS.Item("21").Exento = vExentoAnual
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                ' Without annual data, the per-period cap alone decides the split,
                                ' the same as in p_21's captured branch.
                                If vExento > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vExento
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = vExento
                                    mCONCEPTOS.Item("21").Exento = vExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If

                            End If
                            ' Adds this period's exempt premium to the EXEN running total.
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
    ''' Pays the vacation premium when the worker's hiring anniversary falls inside the pay window.
    ''' The window is either the period itself or the accumulation month, depending on
    ''' Frecuencia_PrimaVac. Company 003 with category factor S is sent to the proportional routine
    ''' instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim vAnual As CLS_CONCEPTO
                        Dim vExentoAnual As Double
                        Dim kVacaciones As Integer = 0, kPVaca As Integer = 0, vFECHARANGO As String
                        Dim vFechaRealAlta As Date, vExento As Double
                        Dim vINICIO As Date, vFIN As Date
                        Dim vBandera As Boolean = False
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            vExento = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' IIf evaluates both branches. An unset FechaIngreso compares equal to
                            ' Nothing (the default Date), and then FechaAlta is used as the hire
                            ' date.
                            vFechaRealAlta = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' In a non-leap period a 29 February hire date is moved to 28
                            ' February, so the anniversary string built below is a valid date.
                            If mPERIODO.IsBisiesto = False And vFechaRealAlta.Day.ToString() = "29" And vFechaRealAlta.Month.ToString() = "2" Then
                                vFechaRealAlta = vFechaRealAlta.AddDays(-1)
                            End If
                            ' The anniversary in the period's fiscal year, written day first.
                            ' CDate parses it with the current culture's date order.
                            vFECHARANGO = vFechaRealAlta.Day.ToString() & "/" & vFechaRealAlta.Month.ToString() & "/" & mPERIODO.Ejercicio.ToString.Trim
                            ' PA frequency uses the period's own dates as the window, and the
                            ' premium can be paid in any period.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                vINICIO = mPERIODO.FechaInicial
                                vFIN = mPERIODO.FechaFinal
                                vBandera = True
                            End If
                            ' IM and FM use the whole accumulation month as the window. The
                            ' premium is paid only in that month's first period (IM) or last
                            ' period (FM).
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                vINICIO = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                vFIN = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then vBandera = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then vBandera = True
                            End If
                            kVacaciones = mTRABAJADOR.f_vaca
                            kPVaca = mTRABAJADOR.f_pvaca

                            ' Four conditions must all hold: the frequency flag is set, the hire
                            ' date is before the window start, and the anniversary falls on or
                            ' between the window start and end. Example: hired 10/3/2015, window
                            ' 1/3/2023 to 31/3/2023, anniversary 10/3/2023, so the premium is
                            ' paid.
                            If vBandera = True And vFechaRealAlta < vINICIO And vINICIO <= CDate(vFECHARANGO) And vFIN >= CDate(vFECHARANGO) Then
                                Dim vDiff As Double
                                vDiff = Decimal.Truncate(CDec(DateDiff(DateInterval.Day, vFechaRealAlta, mPERIODO.FechaInicial.AddMonths(-2)) / 365))
                                ' The premium uses the worker's vacation days and premium
                                ' percentage. Example: 12 days × 400 × 25/100 = 1440. Cap1 records
                                ' the days.
                                mCONCEPTOS.Item("21").Total = (kVacaciones * mTRABAJADOR.SueldoDiario * (kPVaca / 100))
                                mCONCEPTOS.Item("21").Cap1 = kVacaciones
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then 'Prima Vacacional proporcional
                                    ' For company 009 the annual premium is turned into a daily
                                    ' share in Cap3, then multiplied by the day count computed on
                                    ' the next line.
                                    mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                    Dim vDiasProporcional As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(vFechaRealAlta.Day.ToString() & "/" & vFechaRealAlta.Month.ToString() & "/" & DateTime.Now.Year)) And (mPERIODO.FechaFinal >= CDate(vFechaRealAlta.Day.ToString() & "/" & vFechaRealAlta.Month.ToString() & "/" & DateTime.Now.Year))
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * vDiasProporcional
                                End If
                                ' With annual concepts, the remaining annual exempt cap is
                                ' computed exactly as in the proportional routine: full cap at
                                ' year start, otherwise cap minus AcumuladoAnual, floored at 0.
                                If mCONCEPTOSANUALES IsNot Nothing Then
                                    vAnual = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        vExentoAnual = vExento
                                    Else
                                        If vExento.ToString.Trim = vAnual.AcumuladoAnual.ToString.Trim Then
                                            vExentoAnual = 0
                                        Else
                                            vExentoAnual = vExento - vAnual.AcumuladoAnual
                                        End If
                                    End If
                                    If vExentoAnual < 0 Then vExentoAnual = 0

                                    If vExentoAnual > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf vExentoAnual > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = vExentoAnual
                                        mCONCEPTOS.Item("21").Exento = vExentoAnual
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf vExentoAnual = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                Else
                                    ' Without annual data, only the per-period cap decides the
                                    ' split.
                                    If vExento > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vExento
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = vExento
                                        mCONCEPTOS.Item("21").Exento = vExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If
                            ' Runs whether or not the anniversary test passed. When it failed,
                            ' EX21 keeps whatever Total it already had, and that value is added to
                            ' EXEN.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium from captured values only. When concept 21 is not captured, its existing
    ''' Total is kept and only the exempt split is recalculated.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim vExento As Double
                            Dim vExentoAnual As Double
                            Dim vAnual As CLS_CONCEPTO
                            vExento = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado = True Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Stores the worker's premium percentage in Cap2, so the
                                    ' percentage used for the Total is recorded with the concept.
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    ' With no captured days, Cap3 is taken as the premium amount.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If
                            End If
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                ' Reads EX21 from the annual collection, the innermost With.
                                vAnual = .Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    vExentoAnual = vExento
                                Else
                                    ' Here the remaining cap is always cap minus the annual
                                    ' accumulator, with no text-equality shortcut. The floor at 0
                                    ' below covers an accumulator above the cap.
                                    vExentoAnual = vExento - vAnual.AcumuladoAnual
                                End If
                                If vExentoAnual < 0 Then vExentoAnual = 0
                                If vExentoAnual > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf vExentoAnual > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = vExentoAnual
                                    mCONCEPTOS.Item("21").Exento = vExentoAnual
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                If vExento > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - vExento
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = vExento
                                    mCONCEPTOS.Item("21").Exento = vExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                            ' Adds the exempt amount to EXEN, the same as the other premium
                            ' routines.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Premium from a previous fiscal year. When captured, Cap1 is the amount. Otherwise the
    ''' existing Total is kept. Either way it is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the amount, without checking Capturado. If
    ''' all are zero, Total keeps its prior value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured Cap1 becomes the amount. The whole Total is taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Stores the captured Cap1 as a negative Total, so it reduces the perceptions. Unlike the
    ''' neighbouring routines, nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same first-nonzero rule as concept 22: Cap1, then Cap2, then Cap3, otherwise the prior Total
    ''' is kept.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Rent aid prorated by the days actually worked in the period. The captured Cap1 is a monthly
    ''' amount divided by a per-period day base and multiplied by the counted days.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Calendar days in the month of the period's start date, used as the
                        ' divisor for workers who are not in the two special cases.
                        Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)), DIAS_CALCULO As Double

                        ' Counted days are current days + vacation days + SEPD + pending days,
                        ' minus the three incidence counts subtracted just below. Example: 15 + 0
                        ' + 0 + 0 − 2 = 13.
                        DIAS_CALCULO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                        'DIAS DE INCIDENCIAS
                        DIAS_CALCULO -= (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        If mCONCEPTOS.Item("27").Capturado = True Then
                            ' ClaveCompania and CategoriaFactor resolve to mTRABAJADOR, the
                            ' innermost With. Company 008 divides by 30, category factor C by 15,
                            ' and everyone else by the month's length. Example: Cap1 3000 for
                            ' company 008 over 13 days gives 3000/30 × 13 = 1300.
                            If .ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * DIAS_CALCULO
                            ElseIf .CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * DIAS_CALCULO
                            Else
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / DIAS_MES) * DIAS_CALCULO
                            End If
                        End If

                        ' When the concept is not captured, its prior Total is still added to PGR1
                        ' and marked fully taxable.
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
End Class
