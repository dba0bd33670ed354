' Computes a run of payroll perception concepts for one worker and period by reading and writing
' entries of a concept collection keyed by code ("20A", "21", "21A", "22" to "27B") and adding
' taxable and exempt amounts into the running totals "PGR1" and "EXEN". The vacation-proportion
' method fills concept "21" and marks it captured, so the vacation-premium dispatcher must run
' after it. The dispatcher either prices "21" itself or routes to the proportional, anniversary or
' captured variant according to company key and global parameters. All four variants cap the
' exempt part at fifteen daily UMA or minimum-wage units, reduced by what the annual collection
' shows as already exempted. Every method catches any exception, shows its own name in a message
' box and returns Nothing, leaving whatever concept values were already written.
Imports System.Math
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.BaseDeDatos
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DRATAVO_518 : Implements I_FORMULARIO


    ''' <summary>
    ''' Sets the daily vacation proportion (vacation days per year divided by 365) and prices
    ''' concept "20A" as that proportion times paid days times daily salary; the whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Day count of the calendar month that holds the period's start date, used
                        ' only to detect 31-day months.
                        Dim intDiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        Dim intDiasPagoInvert As Integer = 0
                        ' One extra paid day is added only when all five tests hold: a 31-day
                        ' month, category starting with "Q", the last period of the month, worker
                        ' type starting with "C", and the PagoConfianza parameter on.
                        If intDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then intDiasPagoInvert = 1
                        Dim drTipoIntegracion As Data.DataRow()
                        ' Completed years of service; a hire on the last day of one year and a
                        ' period ending the next day gives 0 + 1 = 1. The +1 makes the first year
                        ' of service 1.
                        Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Looks up the integration row for the worker type and service year; with
                        ' no match the proportion stays 0 and "20A" ends at 0.
                        drTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intAntiguedad & "'")
                        Dim dblVacacionesProporcion As Double = 0
                        If drTipoIntegracion.Length > 0 Then
                            Dim intDiasVacaciones As Integer = CInt(drTipoIntegracion(0).Item("dias_vacaciones"))
                            Dim dblPrima As Double = CDbl(drTipoIntegracion(0).Item("porcentaje_prima"))
                            ' With 12 vacation days the proportion is 12 / 365 ≈ 0.032877.
                            dblVacacionesProporcion = intDiasVacaciones / 365
                        End If
                        ' Stores the proportion in "21" as captured, so the Cap1 branch of
                        ' p_21_PRIMA_VACACIONAL_ later treats it as days and prices the premium
                        ' from it.
                        mCONCEPTOS.Item("21").Cap1 = dblVacacionesProporcion
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = dblVacacionesProporcion
                        ' Example: proportion 0.032877, DNOM 15, DPEND 0 and one extra day give 16
                        ' days; with daily salary 500 the total is 0.032877 × 16 × 500 ≈ 263.01.
                        mCONCEPTOS.Item("20A").Total = dblVacacionesProporcion * (mCONCEPTOS.Item("DNOM").Total +
                                                                         mCONCEPTOS.Item("DPEND").Total +
                                                                         intDiasPagoInvert
                                                                         ) * mTRABAJADOR.SueldoDiario
                        ' The proportional vacation amount carries no exempt part here; it is
                        ' never added into "PGR1" by this method.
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
    ''' Entry point for the vacation premium "21": prices a captured premium directly, otherwise
    ''' hands the whole job to one of the three variants chosen by company key and
    ''' TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            ' Exempt cap is 15 daily units, of UMA when the concept is flagged
                            ' Exento_UMA and of the minimum wage otherwise; with a daily UMA of
                            ' 100 the cap is 1500.
                            Dim dblSalario As Double = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA,
                                                                gPARAMS02.UMA_Diario * 15,
                                                                gPARAMS02.SalarioMinimoDf * 15))

                            ' A captured premium is priced and split here without calling any
                            ' variant.
                            If mCONCEPTOS.Item("21").Capturado Then
                                With mCONCEPTOS.Item("21")
                                    If .Cap1 <> 0 Then
                                        ' Cap1 is read as days: 6 days × daily salary 500 ×
                                        ' f_pvaca 25 / 100 gives 750.
                                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                    ElseIf .Cap2 <> 0 Then
                                        .Total = .Cap2

                                    Else
                                        .Total = 0

                                    End If

                                End With

                                ' EX21 is reset first so a zero premium leaves nothing exempt from
                                ' an earlier pass.
                                mCONCEPTOS.Item("EX21").Total = 0

                                If mCONCEPTOS.Item("21").Total <> 0 Then

                                    ' A premium below the cap is fully exempt: with cap 1500 and
                                    ' total 750, Exento is 750 and Gravado 0.
                                    If dblSalario > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - dblSalario)
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        ' At or above the cap the exempt part is the cap itself:
                                        ' total 2000 and cap 1500 give Exento 1500 and Gravado
                                        ' 500. This captured path never adds EX21 into "EXEN",
                                        ' while the three variants do.
                                        mCONCEPTOS.Item("EX21").Total = dblSalario
                                        mCONCEPTOS.Item("21").Exento = dblSalario
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If


                                End If
                            Else

                                ' For company "003" only category "C" gets the anniversary
                                ' variant; other "003" categories get no premium computed in this
                                ' branch.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    ' For every other company the TipoPrimaVacacional parameter
                                    ' picks the variant; a value other than "P", "A" or "C" leaves
                                    ' "21" untouched.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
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
    ''' Prices "21" as a percentage of the vacation amounts "20" plus "20A", then splits it into
    ''' exempt and taxable using the year's remaining exemption when the annual collection is given,
    ''' and the flat 15-unit cap otherwise.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES


                            Dim dblSalario As Double = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA,
                                                                gPARAMS02.UMA_Diario * 15,
                                                                gPARAMS02.SalarioMinimoDf * 15))

                            Dim dblExento As Double

                            ' Captured values are tried in order Cap1 (days), Cap2 (fixed amount),
                            ' Cap3 (percentage of "20" + "20A"); the first nonzero one wins.
                            If mCONCEPTOS.Item("21").Capturado Then
                                With mCONCEPTOS.Item("21")
                                    If .Cap1 <> 0 Then
                                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                    ElseIf .Cap2 <> 0 Then
                                        .Total = .Cap2

                                    ElseIf .Cap3 <> 0 Then
                                        ' Example: "20" at 4000, "20A" at 263.01 and Cap3 at 25
                                        ' give (4263.01) × 0.25 ≈ 1065.75.
                                        .Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (.Cap3 / 100)

                                    Else
                                        .Total = 0

                                    End If

                                End With
                            Else
                                ' Uncaptured premium uses the worker's f_pvaca percentage over
                                ' both vacation amounts; Cap1 keeps the combined day count for
                                ' display or later use.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If


                            Dim oCON As CLS_CONCEPTO
                            ' Without an annual collection the yearly accumulated exemption cannot
                            ' be read, so the fallback below applies the flat cap to this period
                            ' alone.
                            If Not (mCONCEPTOSANUALES Is Nothing) Then

                                ' Inside the innermost With the dot refers to the annual
                                ' collection, so oCON and AcumuladoAnual come from the yearly
                                ' EX21, not from the period's.
                                oCON = .Item("EX21")

                                ' At the start of the year nothing has been exempted yet, so the
                                ' whole cap is available.
                                If mPERIODO.IsAnioInicio Then
                                    dblExento = dblSalario

                                ElseIf CStr(dblSalario.ToString) = CStr(oCON.AcumuladoAnual.ToString) Then
                                    dblExento = 0

                                Else
                                    ' Remaining exemption is the cap minus what the year has used:
                                    ' cap 1500 and 1200 used leave 300.
                                    dblExento = dblSalario - .Item("EX21").AcumuladoAnual
                                End If

                                ' Usage above the cap would make the remainder negative; it is
                                ' floored at 0 so the premium becomes fully taxable.
                                If dblExento < 0 Then dblExento = 0


                                ' Exempt part is the smaller of remaining exemption and the
                                ' premium: remainder 300 with premium 750 gives Exento 300 and
                                ' Gravado 450.
                                If dblExento > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                ElseIf dblExento > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = dblExento
                                    mCONCEPTOS.Item("21").Exento = dblExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If

                            Else
                                ' Without annual data, a positive premium below the cap is fully
                                ' exempt; otherwise Exento is set to the cap even when the premium
                                ' is zero.
                                If dblSalario > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - dblSalario)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    mCONCEPTOS.Item("EX21").Total = dblSalario
                                    mCONCEPTOS.Item("21").Exento = dblSalario
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If


                            End If


                            ' Adds this period's exempt vacation premium into the period's total
                            ' exempt concept.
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
    ''' Pays the vacation premium only in the pay window that contains the worker's anniversary,
    ''' using f_vaca days and the f_pvaca percentage, then splits it like the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim intAniversario As Integer = 0
        Dim intMesAniversario As Integer = 0
        Dim dblExento As Double
        Dim dblSalario As Double
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim intDiasPago As Integer

                            ' Company "003" with category factor "S" is priced proportionally
                            ' instead; that call also adds to "EXEN", and this method adds nothing
                            ' further on that path.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                Dim dblAntiguedad As Double
                                dblSalario = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                                ' A FechaIngreso equal to the default DateTime is treated as
                                ' unset, and FechaAlta is used as the anniversary base.
                                Dim dtmFechaAniversario As DateTime = CType(IIf(DateTime.Compare(mTRABAJADOR.FechaIngreso, Nothing) = 0, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso), DateTime)

                                ' A February 29 hire is moved to February 28 in non-leap periods
                                ' so the anniversary date can be built for this year.
                                If mPERIODO.IsBisiesto = False Then
                                    If dtmFechaAniversario.Day.ToString = "29" And dtmFechaAniversario.Month.ToString = "2" Then
                                        dtmFechaAniversario = dtmFechaAniversario.AddDays(-1)
                                    End If
                                End If

                                ' Anniversary in the period's fiscal year, built as day/month/year
                                ' text; the CDate calls below read it in that order under the
                                ' current culture.
                                Dim strFechaAniversario As String = dtmFechaAniversario.Day.ToString & "/" & dtmFechaAniversario.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                                Dim FechaPeriodo As Date
                                Dim FechaPeriodoFIN As Date
                                Dim EsMesFinYIniPA As Boolean = False


                                ' "PA" makes the window the pay period itself and always allows
                                ' payment.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                    FechaPeriodo = mPERIODO.FechaInicial
                                    FechaPeriodoFIN = mPERIODO.FechaFinal
                                    EsMesFinYIniPA = True
                                End If

                                ' "IM" and "FM" make the window the whole accumulation month, but
                                ' payment is allowed only in its first period ("IM") or its last
                                ' period ("FM").
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    FechaPeriodo = CDate("1/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                                    FechaPeriodoFIN = CDate(CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                        EsMesFinYIniPA = True
                                    End If
                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                        EsMesFinYIniPA = True
                                    End If
                                End If

                                ' f_vaca supplies the vacation days paid and f_pvaca the premium
                                ' percentage.
                                intAniversario = mTRABAJADOR.f_vaca
                                intMesAniversario = mTRABAJADOR.f_pvaca


                                ' Pays only when payment is allowed, the hire date precedes the
                                ' window, and this year's anniversary lies inside the window; any
                                ' other Frecuencia_PrimaVac value leaves the flag false and
                                ' nothing is paid.
                                If EsMesFinYIniPA = True And dtmFechaAniversario < FechaPeriodo And FechaPeriodo <= CDate(strFechaAniversario) And
                                                CDate(FechaPeriodoFIN) >= CDate(strFechaAniversario) Then
                                    dblAntiguedad = Math.Truncate(CDec(DateAndTime.DateDiff(DateInterval.Day, dtmFechaAniversario, mPERIODO.FechaInicial.AddMonths(-2), vbSunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) / 365))

                                    ' Example: 12 days × daily salary 500 × 25 / 100 gives a
                                    ' premium of 1500.
                                    mCONCEPTOS.Item("21").Total = intAniversario * mTRABAJADOR.SueldoDiario * (intMesAniversario / 100)
                                    mCONCEPTOS.Item("21").Cap1 = intAniversario

                                    ' For company "009" the annual amount becomes a daily rate,
                                    ' Total / 365, stored in Cap3 and multiplied by a day count.
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                        mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                        intDiasPago = CInt(DateAndTime.DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(dtmFechaAniversario.Day.ToString & "/" & dtmFechaAniversario.Month.ToString & "/" & CStr(Date.Now.Year)), vbSunday, FirstWeekOfYear.Jan1) And (mPERIODO.FechaFinal >= CDate(dtmFechaAniversario.Day.ToString & "/" & dtmFechaAniversario.Month.ToString & "/" & CStr(Date.Now.Year))))
                                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * intDiasPago
                                    End If


                                    If Not (mCONCEPTOSANUALES Is Nothing) Then
                                        Dim oCON As CLS_CONCEPTO
                                        oCON = .Item("EX21")

                                        ' Remaining exemption follows the same rules as the
                                        ' proportional variant: full cap at year start, 0 when the
                                        ' yearly total equals the cap, else cap minus the yearly
                                        ' total.
                                        If mPERIODO.IsAnioInicio Then
                                            dblExento = dblSalario

                                        ElseIf CStr(dblSalario.ToString.Trim) = CStr(oCON.AcumuladoAnual.ToString.Trim) Then
                                            dblExento = 0

                                        Else
                                            dblExento = dblSalario - .Item("EX21").AcumuladoAnual
                                        End If

                                        If dblExento < 0 Then dblExento = 0


                                        ' Exempt part is the smaller of remaining exemption and
                                        ' premium; a zero remainder makes the whole premium
                                        ' taxable.
                                        If dblExento > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        ElseIf dblExento > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = dblExento
                                            mCONCEPTOS.Item("21").Exento = dblExento
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        ElseIf dblExento = 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        End If

                                    Else
                                        ' Without annual data, a positive premium under the cap is
                                        ' fully exempt; otherwise the cap itself is recorded as
                                        ' exempt.
                                        If dblSalario > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - dblSalario)
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        Else
                                            mCONCEPTOS.Item("EX21").Total = dblSalario
                                            mCONCEPTOS.Item("21").Exento = dblSalario
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If

                                    End If

                                End If

                                ' Runs even when the anniversary test fails, adding whatever EX21
                                ' already holds into "EXEN".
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
    ''' Prices "21" from captured values only, then splits exempt and taxable against the year's
    ''' remaining exemption or the flat cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES


                            Dim dblSalario As Double = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA,
                                                                gPARAMS02.UMA_Diario * 15,
                                                                gPARAMS02.SalarioMinimoDf * 15))

                            Dim dblExento As Double
                            Dim oCON As CLS_CONCEPTO

                            ' An uncaptured concept keeps whatever Total it already had, and only
                            ' the exempt split below is recalculated.
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Cap2 is overwritten with the worker's f_pvaca, so a captured
                                    ' percentage in Cap2 is not used here.
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    ' With Cap1 at zero, Cap3 is taken as the premium amount.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If

                            End If

                            If Not (mCONCEPTOSANUALES Is Nothing) Then
                                oCON = .Item("EX21")

                                ' Unlike the other variants there is no equality test here:
                                ' remaining exemption is the cap at year start, otherwise cap
                                ' minus the yearly exempt total, floored at 0.
                                If mPERIODO.IsAnioInicio Then
                                    dblExento = dblSalario

                                Else
                                    dblExento = dblSalario - .Item("EX21").AcumuladoAnual
                                End If

                                If dblExento < 0 Then dblExento = 0


                                If dblExento > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                ElseIf dblExento > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = dblExento
                                    mCONCEPTOS.Item("21").Exento = dblExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If


                            Else
                                ' Without annual data the flat cap rule applies: a positive
                                ' premium under the cap is fully exempt, otherwise Exento equals
                                ' the cap.
                                If dblSalario > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - dblSalario)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    mCONCEPTOS.Item("EX21").Total = dblSalario
                                    mCONCEPTOS.Item("21").Exento = dblSalario
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If

                            End If

                            ' Adds this period's exempt premium into the period's total exempt
                            ' concept.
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
    ''' Prior-year vacation premium: a captured Cap1 becomes the total, which is fully taxable and
    ''' added into "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                ' An uncaptured concept keeps its existing Total, which is still added to "PGR1"
                ' below.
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
    ''' Productivity bonus taken from the first nonzero of Cap1, Cap2 and Cap3, fully taxable and
    ''' added into "PGR1".
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ' When all three are zero the existing Total is kept and still added to "PGR1".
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
    ''' Captured Cap1 becomes the gratification total, which is fully taxable and added into "PGR1".
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Deduction for overpayment, stored as a negative total; unlike the other concepts it is not
    ''' added into "PGR1".
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("24").Capturado Then
                    ' Captured Cap1 of 300 gives a Total of -300.
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If


                ' Gravado ends equal to the negative Total, since nothing is exempt.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive taken from the first nonzero of Cap1, Cap2 and Cap3, fully taxable and added into
    ''' "PGR1"; with all three at zero the existing Total is kept.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Rent aid prorated by days worked: a captured monthly amount in Cap1 is divided by a base day
    ''' count and multiplied by the worked days.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        Dim dblDias As Double
                        Dim intDiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        ' Worked days are valid, vacation, "SEPD" and pending days, minus the
                        ' "DIASF", "DIASP" and "DIASS" day concepts.
                        dblDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        dblDias = dblDias - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        ' Divisor is chosen in this order: company "008" uses 30, otherwise
                        ' category factor "C" uses 15, otherwise the days of the period's starting
                        ' month.
                        If mCONCEPTOS.Item("27").Capturado Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                ' Example: Cap1 3000 for company "008" with 13 worked days gives
                                ' 3000 / 30 × 13 = 1300.
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 30 * dblDias
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 15 * dblDias
                            Else
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / intDiasMes * dblDias
                            End If

                        End If

                        ' An uncaptured concept keeps its existing Total, which is fully taxable
                        ' and added into "PGR1".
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

    ''' <summary>
    ''' Gasoline aid: a captured Cap1 becomes the total, fully taxable and added into "PGR1";
    ''' uncaptured concepts keep their existing Total.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1

                End If

                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)

        End Try
    End Function

End Class
