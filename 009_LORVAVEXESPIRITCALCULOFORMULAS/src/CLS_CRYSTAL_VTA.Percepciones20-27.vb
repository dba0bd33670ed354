Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Declared with no return type and no Return, so under Option Strict Off it yields Nothing;
    ''' all of its work is done by writing to the concept entries. Inside the inner With, ".Item"
    ''' refers to mCONCEPTOS.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Cap1 holds a captured number of days, pay is days times SueldoDiario (6
                    ' days at 400 gives 2400), and the days are copied to DVAC.Cap1. A zero Cap1
                    ' means Cap2 is taken as a ready-made amount.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ' When nothing is captured, the days come from DVAC.Total and are also stored
                    ' back in Cap1. If DVAC.Total is not positive, Total keeps whatever value it
                    ' already had.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' Runs on every path, so whatever value Total ends with is added to PGR1 and
                    ' is wholly Gravado.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inside the innermost With, a bare ".Categoria", ".IsMesFin" or ".FechaInicial" refers to
    ''' mPERIODO, not to the worker. The result is ProPrima = dias_vacaciones / 365, scaled by the
    ''' days DNOM + DPEND (+1 in one case) and by SueldoDiario.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer, DiasAgregar As Integer
                        DiasMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        DiasAgregar = 0
                        ' One extra day is added only when the period's starting month has 31
                        ' days, the period Categoria begins with "Q", the period closes the month,
                        ' the worker type begins with "C" and PagoConfianza is on. "And" does not
                        ' short-circuit, so every operand is evaluated even when DiasMes is not
                        ' 31.
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            DiasAgregar = 1
                        End If
                        Dim dar() As Data.DataRow, FactorAntig As Integer, ProPrima As Double
                        ' Completed years of service up to the period's final date, plus one,
                        ' so the first year is 1.
                        FactorAntig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Matches the first table row for the trimmed worker type and the
                        ' seniority year, with the year written into the filter as text.
                        dar = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & FactorAntig & "'")
                        Dim DiasVacaciones As Integer, PorcentajePrima As Double
                        ProPrima = 0
                        ' With no matching row, ProPrima stays 0, so "20A" and the Cap1 of "21"
                        ' both become 0. "/" is floating-point division, so 12 / 365 gives about
                        ' 0.0329 and is not truncated.
                        If dar.Length > 0 Then
                            DiasVacaciones = dar(0).Item("dias_vacaciones")
                            PorcentajePrima = dar(0).Item("porcentaje_prima")
                            ProPrima = DiasVacaciones / 365
                        End If
                        ' Marks "21" as captured with Cap1 equal to the proportion. When
                        ' p_21_PRIMA_VACACIONAL_ later runs on the same collection, it takes its
                        ' captured branch and multiplies this Cap1 by SueldoDiario and f_pvaca
                        ' instead of dispatching.
                        mCONCEPTOS.Item("21").Cap1 = ProPrima
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = ProPrima
                        ' Example: ProPrima 12/365 ≈ 0.03288, DNOM 15, DPEND 0, one added day and
                        ' SueldoDiario 500 give 0.03288 × 16 × 500 ≈ 263.01. Unlike "20", this
                        ' total is not added to PGR1 here.
                        mCONCEPTOS.Item("20A").Total = ProPrima * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + DiasAgregar) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "21" directly only when it is captured. Otherwise control passes to one variant
    ''' chosen by gPARAMS02.TipoPrimaVacacional, and those variants also add "EX21" to EXEN, which
    ''' this captured path does not do.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim mCONCEPTOANUAL As CLS_CONCEPTO
                            ' The annual limit is 15 daily units, either UMA_Diario or
                            ' SalarioMinimoDf depending on the Exento_UMA flag of "21". With
                            ' UMA_Diario 100 the limit is 1500. IIf evaluates both operands before
                            ' choosing.
                            Dim TopeExentoAnual As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Example: 12 captured days × SueldoDiario 500 × f_pvaca 25 /
                                    ' 100 = 1500. A nonzero Cap2 is instead taken as a direct
                                    ' amount, and zero in both gives a total of 0.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                                ' EX21 is cleared first, so a zero or negative total leaves
                                ' nothing marked Exento in EX21. Exento and Gravado of "21" are
                                ' not reset on that path.
                                mCONCEPTOS.Item("EX21").Total = 0

                                If mCONCEPTOS.Item("21").Total > 0 Then
                                    If mCONCEPTOSANUALES IsNot Nothing Then
                                        mCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                                        Dim TopeExentoRestante As Double
                                        ' In the period that opens the year, the whole limit is
                                        ' available. Later, the amount already accumulated in the
                                        ' annual "EX21" is subtracted. When the two values print
                                        ' the same as text, the remainder is forced to exactly 0.
                                        If mPERIODO.IsAnioInicio Then
                                            TopeExentoRestante = TopeExentoAnual
                                        Else
                                            If TopeExentoAnual.ToString = mCONCEPTOANUAL.AcumuladoAnual.ToString Then
                                                TopeExentoRestante = 0
                                            Else
                                                TopeExentoRestante = TopeExentoAnual - mCONCEPTOANUAL.AcumuladoAnual
                                            End If
                                        End If
                                        ' A remainder below zero, which happens when the
                                        ' accumulated value has passed the limit, is treated as no
                                        ' room left.
                                        If TopeExentoRestante < 0 Then TopeExentoRestante = 0
                                        If TopeExentoRestante > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf TopeExentoRestante > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total < 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                                        ElseIf TopeExentoRestante > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = TopeExentoRestante
                                            mCONCEPTOS.Item("21").Exento = TopeExentoRestante
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        Else
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        End If
                                    Else
                                    ' Without an annual collection, nothing accumulated earlier is
                                    ' taken into account and the full yearly limit applies to this
                                    ' one total. For example, a total of 2000 against a limit of
                                    ' 1500 splits into 1500 Exento and 500 Gravado.
                                    If mCONCEPTOS.Item("21").Total > TopeExentoAnual And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = TopeExentoAnual
                                        mCONCEPTOS.Item("21").Exento = TopeExentoAnual
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                    End If
                                End If
                            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                                ' "P", "A" and "C" select the proportional, anniversary and
                                ' captured variants. Any other value leaves "21" untouched.
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is taken either from the captured inputs or as f_pvaca percent of the vacation
    ''' totals in "20" and "20A". The Exento part is then split off against the annual limit, and
    ''' EX21 is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim mCONCEPTOANUAL As CLS_CONCEPTO
                            Dim TopeExentoRestante As Double
                            Dim TopeExentoAnual As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' Cap3 is a percentage applied to the current totals of "20"
                                    ' plus "20A". For example, 2400 + 263.01 at 25 gives about
                                    ' 665.75.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                            Else
                                ' The totals of "20" and "20A" are read as they stand, so they
                                ' hold this run's values only if those concepts were computed
                                ' first. Cap1 records their combined day figures.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If
                            ' Same remaining-limit rule as p_21_PRIMA_VACACIONAL_. Here, however,
                            ' the Exento split runs for a total of any sign, because no check for
                            ' a positive total comes first.
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                mCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    TopeExentoRestante = TopeExentoAnual
                                Else
                                    If TopeExentoAnual.ToString = mCONCEPTOANUAL.AcumuladoAnual.ToString Then
                                        TopeExentoRestante = 0
                                    Else
                                        TopeExentoRestante = TopeExentoAnual - mCONCEPTOANUAL.AcumuladoAnual
                                    End If
                                End If
                                If TopeExentoRestante < 0 Then TopeExentoRestante = 0
                                If TopeExentoRestante > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf TopeExentoRestante > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = TopeExentoRestante
                                    mCONCEPTOS.Item("21").Exento = TopeExentoRestante
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            ElseIf TopeExentoAnual > mCONCEPTOS.Item("21").Total Then
                                ' In this branch the limit exceeds the total, so the amount added
                                ' to PGR1 (total minus limit) is negative. A total of 1000 against
                                ' 1500 lowers PGR1 by 500.
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - TopeExentoAnual
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                ' The total reaches or passes the limit: exactly the limit is
                                ' Exento, the rest is Gravado, and PGR1 is not touched.
                                mCONCEPTOS.Item("EX21").Total = TopeExentoAnual
                                mCONCEPTOS.Item("21").Exento = TopeExentoAnual
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                            ' Runs after every branch, so EXEN always grows by the EX21 value set
                            ' above.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays "21" only in the calculation window that contains the worker's anniversary. The days
    ''' and percentage come from dbTIPOSINTEGRACION for the seniority year, or else from f_vaca and
    ''' f_pvaca. The result then goes through the same Exento split against the annual limit.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dias_vacaciones As Integer = 0
            ' porcentaje_prima is a Double, so a fractional percentage from f_pvaca or from the
            ' table is kept as it is.
            Dim porcentaje_prima As Double = 0
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim mCONCEPTOANUAL As CLS_CONCEPTO
                            Dim dar() As Data.DataRow
                            Dim AntiguedadIngreso As DateTime
                            Dim FactorAntigAnioProp As Double
                            Dim TopeExentoAnual As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' An unset FechaIngreso compares equal to Nothing, the default
                            ' DateTime, and FechaAlta is used in its place.
                            AntiguedadIngreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' A 29 February start date is moved back to 28 February when the
                            ' period's year is not a leap year, so the anniversary built below is
                            ' a real date in that year.
                            If Not mPERIODO.IsBisiesto And AntiguedadIngreso.Day.ToString = "29" And AntiguedadIngreso.Month.ToString = "2" Then AntiguedadIngreso = AntiguedadIngreso.AddDays(-1)
                            ' The anniversary in the period's Ejercicio, built day first. CDate
                            ' parses it, and the window strings below, with the current culture's
                            ' date order.
                            Dim FechaTope As String = AntiguedadIngreso.Day.ToString + "/" + _
                                                      AntiguedadIngreso.Month.ToString + "/" + _
                                                      mPERIODO.Ejercicio.ToString.Trim
                            Dim FechainicioOp, FechaFinalOp As DateTime
                            Dim PagaPrima As Boolean = False
                            ' "PA" uses the period's own dates as the window and always allows
                            ' payment.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                FechainicioOp = mPERIODO.FechaInicial
                                FechaFinalOp = mPERIODO.FechaFinal
                                PagaPrima = True
                            End If
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or _
                                gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                ' "IM" and "FM" use the whole MesAcumula month (day 1 to
                                ' Dias_Mes). Payment is allowed only in the period that starts the
                                ' month ("IM") or the one that ends it ("FM"). Any other frequency
                                ' leaves PagaPrima False, so nothing is paid.
                                FechainicioOp = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                FechaFinalOp = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then PagaPrima = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then PagaPrima = True
                            End If
                            ' Defaults from the worker record, used when the table has no row for
                            ' the seniority year.
                            dias_vacaciones = mTRABAJADOR.f_vaca
                            porcentaje_prima = mTRABAJADOR.f_pvaca
                            ' Requires that the worker started before the window opens and that
                            ' the anniversary falls inside the window, both ends included. With
                            ' "And", CDate(FechaTope) is evaluated even when PagaPrima is False.
                            If PagaPrima And AntiguedadIngreso < FechainicioOp And _
                                FechainicioOp <= CDate(FechaTope) And _
                                FechaFinalOp >= CDate(FechaTope) Then
                                ' Seniority is counted to two months before the period start, then
                                ' truncated and increased by one. For example, 3222 days / 365 =
                                ' 8.83, which truncates to 8, giving year 9 for the table lookup.
                                FactorAntigAnioProp = DateDiff(DateInterval.Day, AntiguedadIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                FactorAntigAnioProp = Decimal.Truncate(FactorAntigAnioProp)
                                FactorAntigAnioProp += 1
                                dar = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & FactorAntigAnioProp & "'")
                                If dar.Length > 0 Then
                                    dias_vacaciones = dar(0).Item("dias_vacaciones")
                                    porcentaje_prima = dar(0).Item("porcentaje_prima")
                                End If
                                ' Example: 12 days × SueldoDiario 500 × 25 / 100 = 1500. Cap1 then
                                ' holds the days used.
                                mCONCEPTOS.Item("21").Total = dias_vacaciones * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                                mCONCEPTOS.Item("21").Cap1 = dias_vacaciones
                                If mCONCEPTOSANUALES IsNot Nothing Then
                                    mCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                                    Dim TopeExentoRestante As Double
                                    If mPERIODO.IsAnioInicio Then
                                        TopeExentoRestante = TopeExentoAnual
                                    Else
                                        If TopeExentoAnual.ToString.Trim = mCONCEPTOANUAL.AcumuladoAnual.ToString.Trim Then
                                            TopeExentoRestante = 0
                                        Else
                                            TopeExentoRestante = TopeExentoAnual - mCONCEPTOANUAL.AcumuladoAnual
                                        End If
                                    End If
                                    If TopeExentoRestante < 0 Then TopeExentoRestante = 0
                                    If TopeExentoRestante > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf TopeExentoRestante > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = TopeExentoRestante
                                        mCONCEPTOS.Item("21").Exento = TopeExentoRestante
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf TopeExentoRestante = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                ElseIf mCONCEPTOS.Item("21").Total > TopeExentoAnual Then
                                    ' Without an annual collection, any excess over the limit is
                                    ' added to PGR1 as well as being Gravado. A total of 2000
                                    ' against 1500 adds 500.
                                    mCONCEPTOS.Item("EX21").Total = TopeExentoAnual
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - TopeExentoAnual
                                    mCONCEPTOS.Item("21").Exento = TopeExentoAnual
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                            ' Runs whether or not the prima was paid this period, so EXEN grows by
                            ' whatever EX21 holds at this point.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the total only from the captured inputs, then splits it against the annual limit like
    ''' the other variants. When "21" is not captured, its existing Total is split as it is.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim mCONCEPTOANUAL As CLS_CONCEPTO
                            Dim TopeExentoAnual As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Cap2 is overwritten with the worker's f_pvaca before use, so
                                    ' any percentage typed into Cap2 is replaced. 10 days × 500 ×
                                    ' 20 / 100 gives 1000.
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    ' With Cap1 zero, Cap3 is taken as the amount, even if it is
                                    ' also zero.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If
                            End If
                            ' Unlike the other variants, there is no text-equality check here: the
                            ' remainder is simply the limit minus the accumulated value, clamped
                            ' at zero below.
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                mCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                                Dim TopeExentoRestante As Double
                                If mPERIODO.IsAnioInicio Then
                                    TopeExentoRestante = TopeExentoAnual
                                Else
                                    TopeExentoRestante = TopeExentoAnual - mCONCEPTOANUAL.AcumuladoAnual
                                End If
                                If TopeExentoRestante < 0 Then TopeExentoRestante = 0
                                If TopeExentoRestante > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf TopeExentoRestante > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = TopeExentoRestante
                                    mCONCEPTOS.Item("21").Exento = TopeExentoRestante
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            ElseIf TopeExentoAnual > mCONCEPTOS.Item("21").Total Then
                                ' The limit exceeds the total here, so the amount added to PGR1 is
                                ' the negative difference, as in the proportional variant.
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - TopeExentoAnual
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = TopeExentoAnual
                                mCONCEPTOS.Item("21").Exento = TopeExentoAnual
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes the total. Without capture, the existing Total is kept. Either way
    ''' it is added to PGR1 and is wholly Gravado.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is the first nonzero of Cap1, Cap2 and Cap3, with no Capturado check. For example,
    ''' Cap1 0 and Cap2 750 give 750. When all three are zero, the earlier Total is kept and still
    ''' added to PGR1.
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
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "21A": a captured Cap1 becomes the total, which is added to PGR1 and is
    ''' wholly Gravado.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is stored with its sign flipped, so 300 becomes −300 and Gravado is −300
    ''' too. This concept is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then .Item("24").Total = .Item("24").Cap1 * -1
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as "22": Cap1, then Cap2, then Cap3, otherwise the earlier Total is
    ''' kept. The result is added to PGR1 in full.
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
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads a captured amount over the days counted for the period, with the divisor chosen by
    ''' company or category. The result is added to PGR1 and is wholly Gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    Dim DiasMes As Integer
                    ' Inside With mPERIODO, so this is the number of days in the month where the
                    ' period starts.
                    DiasMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    With mTRABAJADOR
                        Dim DiasTrabajados As Double
                        ' Counted days are DVIG + DVAC + SEPD + DPEND, less DIASF + DIASP + DIASS.
                        ' The result can be fractional, or negative if the deductions are larger.
                        DiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        DiasTrabajados = DiasTrabajados - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)
                        ' Company "008" divides by 30, CategoriaFactor "C" by 15, and everything
                        ' else by the days in the month. For example, 3000 / 31 × 14 days ≈
                        ' 1354.84. Without capture, Total keeps its earlier value.
                        If mCONCEPTOS.Item("27").Capturado Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * DiasTrabajados
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * DiasTrabajados
                            Else
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / DiasMes) * DiasTrabajados
                            End If
                        End If
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)
        End Try
    End Function
End Class
