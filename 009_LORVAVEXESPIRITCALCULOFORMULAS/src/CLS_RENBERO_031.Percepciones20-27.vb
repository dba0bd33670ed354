' Computes payroll earning concepts 20 through 27 for one worker and one period by reading and
' writing entries of a shared concept collection keyed by code. Each routine sets a concept's
' Total and then splits it into Exento and Gravado, and most also add the Total into the PGR1
' accumulator. The three variants for concept 21 also cap the exempt part with a 15-day UMA or
' minimum-wage limit and add EX21 into EXEN. p_21_PRIMA_VACACIONAL_ picks among these variants
' using the company key, CategoriaFactor and gPARAMS02.TipoPrimaVacacional. Call order matters:
' p_20A_VacacionesProporcionNom marks concept 21 as captured and fills its Cap1, and the
' proportional variant reads the totals of 20 and 20A. Every routine catches its own exceptions
' and shows a message box, so a failure leaves concepts partly updated and is not reported to the
' caller.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_RENBERO_031 : Implements I_FORMULARIO
    ''' <summary>
    ''' Concept 20. When it is captured, Cap1 is a day count paid at SueldoDiario and is copied to
    ''' DVAC's Cap1; if Cap1 is zero, Cap2 is taken directly as the amount. Otherwise the DVAC total
    ''' supplies the days. For example, Cap1 = 6 with SueldoDiario 400 gives a Total of 2400, all of
    ''' it taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If the concept is not captured and DVAC is zero or less, Total keeps
                        ' whatever value it already held, and that value is still added to PGR1
                        ' below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' The addition is cumulative, so running this routine twice for the same
                    ' worker and collection counts concept 20 twice in PGR1.
                    .Item("PGR1").Total += .Item("20").Total

                    ' With Exento forced to zero, Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' The exception is swallowed. The function returns Nothing whether it succeeds or
            ' fails, so the only sign of failure is this message box.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20A accrues vacation pay in proportion to the days paid in this payroll. The daily
    ''' ratio is the vacation days for the service year in progress divided by 365, looked up by
    ''' worker type and year in dbTIPOSINTEGRACION. Unlike concept 20, this routine does not add to
    ''' PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim ld_DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim IsQuincena31 As Integer = 0

                        ' Adds one extra day when all of these hold: the month of FechaInicial has
                        ' 31 days, Categoria starts with Q, the period is IsMesFin, TipoTrabajador
                        ' starts with C, and PagoConfianza is set. In that case the proportion
                        ' covers day 31 of the month.
                        If ld_DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then IsQuincena31 = 1

                        ' The year of service in progress: completed years at FechaFinal plus one.
                        Dim ld_Ejercicio As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Doubling single quotes keeps the worker type a valid string literal
                        ' inside the DataTable.Select filter. The service year is compared as a
                        ' quoted value against antiguedad.
                        Dim data As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ld_Ejercicio & "'")
                        Dim ldb_DiasVacaEjer As Double = 0
                        Dim ldb_PrimaVacaEjerc As Double = 0
                        ' If no row matches, the ratio stays 0, so 20A's Total becomes 0 and
                        ' concept 21 is still marked captured with Cap1 = 0.
                        If data.Length > 0 Then
                            Dim ld_DiasVacaciones As Integer = data(0)("dias_vacaciones")
                            ldb_PrimaVacaEjerc = data(0)("porcentaje_prima")
                            ' The / operator yields a Double, so 12 days gives a ratio of about
                            ' 0.0329 rather than 0.
                            ldb_DiasVacaEjer = ld_DiasVacaciones / 365
                        End If

                        ' Marking concept 21 as captured with Cap1 set to this ratio sends later
                        ' calls to the concept 21 variants into their captured branch. There, Cap1
                        ' is used as the day count.
                        .Item("21").Cap1 = ldb_DiasVacaEjer
                        .Item("21").Capturado = True

                        .Item("20A").Cap1 = ldb_DiasVacaEjer
                        ' Worked example: ratio 12/365, DNOM 15, DPEND 0, IsQuincena31 1 and
                        ' SueldoDiario 365 give 12/365 × 16 × 365 = 192.
                        .Item("20A").Total = ldb_DiasVacaEjer * (.Item("DNOM").Total + .Item("DPEND").Total + IsQuincena31) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for concept 21. A captured value is priced and exempted here directly. Otherwise
    ''' the routine delegates to the aniversario, proporcional or capturada variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOSANUALES
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' The exempt limit is 15 days of either UMA_Diario or SalarioMinimoDf,
                            ' chosen by the concept's Exento_UMA flag. For example, UMA_Diario 100
                            ' gives a limit of 1500.
                            Dim ldb_limite As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' Cap1 is days and f_pvaca is a percentage. For example, 6
                                    ' days × 400 × 25% gives 600.
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                .Item("EX21").Total = 0
                                ' On this captured path the limit applies per period only: annual
                                ' accumulations are not consulted, and EX21 is not added into
                                ' EXEN. A Total of 2000 against a limit of 1500 gives Exento 1500
                                ' and Gravado 500.
                                If .Item("21").Total <> 0 Then
                                    If ldb_limite > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - ldb_limite)

                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = ldb_limite
                                        .Item("21").Exento = ldb_limite
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            Else
                                ' In company 003, only CategoriaFactor C reaches the anniversary
                                ' variant; other 003 workers get no computation here. Every other
                                ' company chooses by TipoPrimaVacacional (P, A or C), and any
                                ' other value leaves concept 21 untouched.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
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
    ''' Proportional vacation premium. If the concept is captured, the first non-zero of Cap1
    ''' (days), Cap2 (amount) or Cap3 (a percentage of the 20 + 20A totals) decides the Total. If
    ''' not, the f_pvaca percentage is applied to the 20 + 20A totals.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOSANUALES
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim ldb_limite As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' Example: 20 = 2400 and 20A = 192 at f_pvaca 25 give a Total of
                                ' 648. Cap1 then records the combined days of the two concepts.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            Dim lconcepto_anual As CLS_CONCEPTO
                            Dim ldb_ExentoAcumuladoAnual As Double = 0
                            ' With an annual collection, the allowance still available is the
                            ' limit minus EX21's AcumuladoAnual, or the full limit in the first
                            ' period of the year. For example, a limit of 1500 with 1000 already
                            ' accumulated leaves 500, so a Total of 648 splits into Exento 500 and
                            ' Gravado 148.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                lconcepto_anual = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    ldb_ExentoAcumuladoAnual = ldb_limite
                                Else
                                    ' Equality is tested on the string forms of the two values;
                                    ' when they match, no allowance remains.
                                    If ldb_limite.ToString = lconcepto_anual.AcumuladoAnual.ToString Then
                                        ldb_ExentoAcumuladoAnual = 0
                                    Else
                                        ldb_ExentoAcumuladoAnual = ldb_limite - lconcepto_anual.AcumuladoAnual
                                    End If
                                End If
                                ' Flooring at zero stops an annual accumulation above the limit
                                ' from producing a negative Exento.
                                If ldb_ExentoAcumuladoAnual < 0 Then ldb_ExentoAcumuladoAnual = 0

                                If ldb_ExentoAcumuladoAnual > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                ElseIf ldb_ExentoAcumuladoAnual > 0 Then
                                    .Item("EX21").Total = ldb_ExentoAcumuladoAnual
                                    .Item("21").Exento = ldb_ExentoAcumuladoAnual
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else
                                ' Without an annual collection, each period is capped on its own.
                                ' A zero or negative Total yields EX21 = 0 and Exento = 0.
                                If ldb_limite > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - ldb_limite)

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = IIf(.Item("21").Total > 0, ldb_limite, 0)
                                    .Item("21").Exento = .Item("EX21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If


                            ' The addition is cumulative, so EXEN grows by EX21 on every call,
                            ' including repeated calls for the same worker.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium. It pays a full year's premium (f_vaca days × SueldoDiario ×
    ''' f_pvaca%) only when the worker's anniversary in Ejercicio falls inside the payment window.
    ''' Company 003 with CategoriaFactor "S" is sent to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        Else


                            Dim ld_dias_vaca_EsperaAnio As Integer = 0
                            Dim ld_per_prima_vaca_EsperaAnio As Integer = 0

                            Dim ldb_fechaIniPagoPrimaVacacional As DateTime
                            Dim ldb_fechaFinPagoPrimaVacacional As DateTime
                            Dim IsAniversario As Boolean = False

                            Dim ldb_limite As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' #12:00:00 AM# is the default Date value, so a worker with no
                            ' FechaIngreso falls back to FechaAlta.
                            Dim ld_Fecha_Base As DateTime = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' In a non-leap period, a 29 February base date moves to the 28th.
                            ' Without this, the day/month/Ejercicio string below would name a date
                            ' that does not exist.
                            If Not mPERIODO.IsBisiesto And ld_Fecha_Base.Day.ToString = "29" And ld_Fecha_Base.Month.ToString = "2" Then
                                ld_Fecha_Base = ld_Fecha_Base.AddDays(-1)
                            End If

                            ' The anniversary is built as text in day/month/year order. Both CDate
                            ' here and the implicit string-to-date conversions below depend on the
                            ' current culture reading the day first.
                            Dim vfechaA As String = ld_Fecha_Base.Day.ToString & "/" & ld_Fecha_Base.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                            ' VARIABLE DE VERIFICA SI FECHA INGRESO CALZA CON EL PERIODO QUE NOS MANDAN INICIO
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                ' With frequency PA the window is the payroll period itself, and
                                ' the anniversary check always runs.
                                ldb_fechaIniPagoPrimaVacacional = mPERIODO.FechaInicial
                                ldb_fechaFinPagoPrimaVacacional = mPERIODO.FechaFinal
                                IsAniversario = True
                            End If

                            ' With IM or FM the window is the whole accumulation month, from day 1
                            ' to Dias_Mes. Payment is allowed only in the IsMesInicio period for
                            ' IM or the IsMesFin period for FM. With any other frequency
                            ' IsAniversario stays False and nothing is computed, but EXEN still
                            ' receives EX21's existing Total further down.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                ldb_fechaIniPagoPrimaVacacional = ("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                ldb_fechaFinPagoPrimaVacacional = (mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                                If (mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM") Then IsAniversario = True
                                If (mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM") Then IsAniversario = True
                            End If

                            ld_dias_vaca_EsperaAnio = mTRABAJADOR.f_vaca
                            ld_per_prima_vaca_EsperaAnio = mTRABAJADOR.f_pvaca

                            ' The base date must fall before the window starts, and the
                            ' anniversary must fall inside the window. For example, a worker who
                            ' joined on 15 March is paid when the window is March of Ejercicio,
                            ' but not when it is April.
                            If IsAniversario And ld_Fecha_Base < ldb_fechaIniPagoPrimaVacacional And ldb_fechaIniPagoPrimaVacacional <= CDate(vfechaA) And ldb_fechaFinPagoPrimaVacacional >= CDate(vfechaA) Then

                                ' Example: 12 days × 400 × 25% gives a Total of 1200. Cap1 stores
                                ' the 12 days.
                                .Item("21").Total = (ld_dias_vaca_EsperaAnio * mTRABAJADOR.SueldoDiario * (ld_per_prima_vaca_EsperaAnio / 100))
                                .Item("21").Cap1 = ld_dias_vaca_EsperaAnio

                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    ' For this company, Cap3 holds the premium's daily share
                                    ' (Total / 365), and the Total is then rebuilt as that share
                                    ' times a day count.
                                    .Item("21").Cap3 = .Item("21").Total / 365

                                    Dim ld_dias_Calzan As Integer = (DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(ld_Fecha_Base.Day.ToString & "/" & ld_Fecha_Base.Month.ToString & "/" & DateTime.Now.Year)) And (mPERIODO.FechaFinal >= CDate(ld_Fecha_Base.Day.ToString & "/" & ld_Fecha_Base.Month.ToString & "/" & DateTime.Now.Year)))
                                    .Item("21").Total = (.Item("21").Cap3 * ld_dias_Calzan)

                                End If

                                Dim lconcepto_anual As CLS_CONCEPTO
                                Dim ldb_ExentoAcumuladoAnual As Double = 0
                                ' Same annual capping as the proportional variant, except that
                                ' both strings are trimmed before they are compared. After the
                                ' zero floor, the final ElseIf covers the only case left.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    lconcepto_anual = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        ldb_ExentoAcumuladoAnual = ldb_limite
                                    Else
                                        If ldb_limite.ToString.Trim = lconcepto_anual.AcumuladoAnual.ToString.Trim Then
                                            ldb_ExentoAcumuladoAnual = 0
                                        Else
                                            ldb_ExentoAcumuladoAnual = ldb_limite - lconcepto_anual.AcumuladoAnual
                                        End If
                                    End If
                                    If ldb_ExentoAcumuladoAnual < 0 Then ldb_ExentoAcumuladoAnual = 0

                                    If ldb_ExentoAcumuladoAnual > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf ldb_ExentoAcumuladoAnual > 0 Then
                                        .Item("EX21").Total = ldb_ExentoAcumuladoAnual
                                        .Item("21").Exento = ldb_ExentoAcumuladoAnual
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf ldb_ExentoAcumuladoAnual = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                Else
                                    If ldb_limite > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - ldb_limite)

                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If
                            End If

                            ' Runs whether or not the anniversary matched, so EX21's current Total
                            ' is always added into EXEN.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium. Only a captured concept is recomputed. With Cap1 days, Cap2 is
    ''' overwritten with the worker's f_pvaca before it is used as the percentage; otherwise Cap3 is
    ''' the amount. A concept that is not captured keeps its earlier Total, and only the exempt
    ''' split is redone.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOSANUALES
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim ldb_limite As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100))
                                Else
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            Dim ldb_diferencia As Double
                            Dim lconcepto_anual As CLS_CONCEPTO
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                lconcepto_anual = mCONCEPTOSANUALES.Item("EX21")

                                ' The annual allowance is computed as in the other variants but
                                ' without the string-equality check. An accumulation of 1500
                                ' against a limit of 1500 gives 0 directly, and a negative
                                ' difference is floored to 0.
                                If mPERIODO.IsAnioInicio Then
                                    ldb_diferencia = ldb_limite
                                Else
                                    ldb_diferencia = ldb_limite - lconcepto_anual.AcumuladoAnual
                                End If
                                If ldb_diferencia < 0 Then ldb_diferencia = 0

                                If ldb_diferencia > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf ldb_diferencia > 0 Then
                                    .Item("EX21").Total = ldb_diferencia
                                    .Item("21").Exento = ldb_diferencia
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else
                                ' Per-period cap when no annual collection is passed. A Total of
                                ' zero or less leaves EX21 and Exento at 0.
                                If ldb_limite > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - ldb_limite)

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = IIf(.Item("21").Total > 0, ldb_limite, 0)
                                    .Item("21").Exento = .Item("EX21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If


                            ' Cumulative, like the other variants, so EX21 is added to EXEN on
                            ' each call.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21A. When captured, Cap1 is the amount itself; otherwise the existing Total is kept.
    ''' Either way that Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes the first non-zero of Cap1, Cap2 or Cap3 as its amount, whatever the
    ''' Capturado flag says. For example, Cap1 0 and Cap2 300 give 300. If all three are zero, the
    ''' prior Total stays and is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 23 follows the same rule as 21A: a captured Cap1 is the amount, and all of it is
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 24 stores the captured Cap1 as a negative Total, so 150 becomes −150 and Gravado is
    ''' negative too. Unlike its neighbours, it does not touch PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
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
    ''' Concept 25 uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept 22, and
    ''' adds its Total to PGR1 in full.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 27 prorates a captured monthly amount (Cap1) over the days worked. Days worked are
    ''' DVIG + DVAC + SEPD + DPEND, minus DIASF, DIASP and DIASS.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' DaysInMonth always returns 28 to 31, so the default divisor below is never
                    ' zero.
                    Dim ld_DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim ld_DiasLaborados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    ld_DiasLaborados = ld_DiasLaborados - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    ' The divisor is 30 for company 008, 15 for CategoriaFactor C, and otherwise
                    ' the number of days in FechaInicial's month. For example, Cap1 3000 with 15
                    ' days worked gives 1500 at 30, 3000 at 15, and about 1451.61 at 31.
                    If .Item("27").Capturado Then
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                            .Item("27").Total = (.Item("27").Cap1 / 30 * ld_DiasLaborados)
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15 * ld_DiasLaborados)
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / ld_DiasMes * ld_DiasLaborados)
                        End If
                    End If

                    ' If the concept is not captured, the earlier Total is still added to PGR1 and
                    ' split as fully taxable.
                    .Item("PGR1").Total += .Item("27").Total

                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

End Class
