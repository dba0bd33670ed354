' Computes earnings concepts 20 to 27 for one worker and period: vacation pay, proportional
' vacation, the vacation premium with its tax-exempt split, prior-year premium, productivity
' award, May 10 bonus, excess-payment discount, incentive and rent aid. Every method reads and
' writes entries of the shared concept collection keyed by code strings. Each method sets Total,
' then Exento, and Gravado as Total minus Exento; most also add Total into the "PGR1" accumulator,
' and the premium strategies add "EX21" into "EXEN". Call order matters: the proportional premium
' reads the Totals and Cap1 of "20" and "20A", and p_20A marks "21" as captured, which changes the
' path p_21 takes afterwards. Each method catches its own exception and shows it in a message box
' without rethrowing, so fields written before the failure keep their new values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    'Vacaciones
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Vacation pay. When concept 20 is captured, Cap1 is a day count priced at SueldoDiario,
        ' and those days are copied into DVAC.Cap1; a zero Cap1 makes Cap2 a fixed amount.
        ' Example: Cap1 3 with SueldoDiario 500 gives Total 1500.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS.Item("20").Capturado Then
                        If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                            mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20").Cap1
                        Else
                            mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
                        End If
                    Else
                        ' Not captured: DVAC.Total supplies the days and is recorded back in
                        ' 20.Cap1. If DVAC.Total is zero or negative, 20.Total keeps whatever
                        ' value it already had, and that value is still added to PGR1 below.
                        If mCONCEPTOS.Item("DVAC").Total > 0 Then
                            mCONCEPTOS.Item("20").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DVAC").Total
                            mCONCEPTOS.Item("20").Cap1 = mCONCEPTOS.Item("DVAC").Total
                        End If
                    End If

                    ' Vacation pay is added to the PGR1 accumulator on every path, including a
                    ' zero or stale Total.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20").Total

                    ' Vacation pay has no exempt part, so Gravado equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' The error is only shown to the user, and the caller continues with whatever concept
            ' fields were already updated.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation for the days paid in this period. The daily rate is vacation days from the
    ''' integration table divided by 365. It is multiplied by days paid (DNOM plus DPEND, plus an
    ''' optional extra day) and then by SueldoDiario. The rate is also written to 21.Cap1, and 21 is
    ''' marked captured, so a later p_21 call with a nonzero rate computes the premium as rate ×
    ''' SueldoDiario × f_pvaca%.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Days in the month of the period's start date; only a 31-day month can
                        ' earn the extra day below.
                        Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim mSUMAR_UN_DIA As Integer = 0

                        ' The extra day needs all five conditions: a 31-day month, a period
                        ' category starting with "Q", a month-end period, a worker type starting
                        ' with "C", and PagoConfianza on. And, not AndAlso, evaluates every
                        ' operand.
                        If mDIAS_MES = 31 And
                            Mid(.Categoria, 1, 1) = "Q" And
                            .IsMesFin And
                            Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                            gPARAMS02.PagoConfianza Then

                            mSUMAR_UN_DIA = 1

                        End If

                        ' Seniority is the full years worked plus 1. Entry on 31/12/2019 with
                        ' period end 15/01/2020 gives 0 full years, plus 1 gives seniority 1.
                        Dim xANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Filters the integration table by the trimmed worker type, with single
                        ' quotes doubled so the filter expression stays valid, and by the computed
                        ' seniority. Only the first matching row is used.
                        Dim xSELECT As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & xANTIGUEDAD & "'")
                        Dim xTASA_DIARIA As Double = 0.0
                        ' With no matching row the rate stays 0, so 20A.Total and 21.Cap1 both
                        ' become 0.
                        If xSELECT.Length > 0 Then
                            Dim DIAS_VACA As Integer = xSELECT(0).Item("dias_vacaciones")
                            Dim PORCENTAJE As Double = xSELECT(0).Item("porcentaje_prima")
                            ' Example: 12 vacation days gives 12 / 365 ≈ 0.032877 days accrued per
                            ' day paid.
                            xTASA_DIARIA = DIAS_VACA / 365
                        End If

                        mCONCEPTOS.Item("21").Cap1 = xTASA_DIARIA
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = xTASA_DIARIA

                        ' Example: rate 0.032877, DNOM 15, DPEND 0 and the extra day give 16 days;
                        ' with SueldoDiario 400 this is 0.032877 × 16 × 400 ≈ 210.41.
                        mCONCEPTOS.Item("20A").Total = xTASA_DIARIA * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mSUMAR_UN_DIA) * mTRABAJADOR.SueldoDiario
                        ' Fully taxed. Unlike concept 20, this Total is not added to PGR1 in this
                        ' method.
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    'Prima Vacacional
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Vacation premium dispatcher. A captured concept 21 is computed and split here. Otherwise
        ' the worker's company and gPARAMS02.TipoPrimaVacacional choose the proportional,
        ' anniversary or captured strategy, and that strategy does the split and the EXEN sum.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            ' The exemption cap is 15 daily UMA when 21.Exento_UMA is set,
                            ' otherwise 15 daily minimum wages. Example: daily UMA 100 gives a cap
                            ' of 1500.
                            Dim EX As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' This captured path splits against the per-period cap only, and does
                            ' not add EX21 into EXEN.
                            If mCONCEPTOS.Item("21").Capturado Then

                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Cap1 is days and f_pvaca is a percentage. Example: 10 days ×
                                    ' 400 × 25 / 100 = 1000.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                Else
                                    mCONCEPTOS.Item("21").Total = 0

                                End If

                                ' EX21 is reset first, so a zero premium leaves no exempt amount
                                ' from an earlier run.
                                mCONCEPTOS.Item("EX21").Total = 0
                                If mCONCEPTOS.Item("21").Total <> 0 Then
                                    ' If the premium is below the cap, all of it is exempt and
                                    ' Gravado is 0, and PGR1 changes by Total − EX. Example: Total
                                    ' 1000 with cap 1500 gives Exento 1000.
                                    If EX > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EX)
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        ' If the premium reaches the cap, the exemption is the
                                        ' cap. Example: Total 2000 with cap 1500 gives Exento 1500
                                        ' and Gravado 500.
                                        mCONCEPTOS.Item("EX21").Total = EX
                                        mCONCEPTOS.Item("21").Exento = EX
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            Else
                                ' For company "003", only CategoriaFactor "C" gets a premium on
                                ' this uncaptured path, and it always uses the anniversary
                                ' strategy; other "003" categories leave concept 21 unchanged.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    'Aniversario
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    ' A TipoPrimaVacacional other than "P", "A" or "C" runs no
                                    ' strategy, so concept 21 and EX21 keep their previous values.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then

                                        'Proporcional al calculo
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                                        'Aniversario
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then


                                        'Capturada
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
    ''' Premium as a percentage of this period's vacation pay. It must run after concepts 20 and 20A
    ''' are computed. The exemption is limited by what remains of the yearly cap after EX21 amounts
    ''' accumulated earlier in the year, or by the per-period cap when no annual collection is
    ''' passed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim I21 As CLS_CONCEPTO
                            Dim EX As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                            ' Captured inputs are tried in order: Cap1 is days at SueldoDiario ×
                            ' f_pvaca%, Cap2 is a fixed amount, and Cap3 is a percentage of
                            ' vacation pay 20 + 20A. If all three are zero, Total is 0.
                            If mCONCEPTOS.Item("21").Capturado Then

                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' Example: 20.Total 1500 and 20A.Total 210 with Cap3 25 gives
                                    ' (1710) × 0.25 = 427.50.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If

                            Else
                                ' Uncaptured: f_pvaca% of the combined vacation pay. Cap1 records
                                ' 20's days plus 20A's daily rate.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            ' With annual data, EXS is the part of the yearly cap still unused by
                            ' earlier periods' EX21.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                I21 = mCONCEPTOSANUALES.Item("EX21")
                                Dim EXS As Double
                                ' The first period of the year has no prior accumulation, so the
                                ' whole cap is available.
                                If mPERIODO.IsAnioInicio Then
                                    EXS = EX
                                Else
                                    ' Equality is tested on the string forms of both doubles; when
                                    ' they match, no exemption remains.
                                    If EX.ToString = I21.AcumuladoAnual.ToString Then
                                        EXS = 0
                                    Else
                                        ' Example: cap 1500 with 1200 already exempt this year
                                        ' leaves EXS 300.
                                        EXS = EX - I21.AcumuladoAnual
                                    End If
                                End If

                                ' Accumulation above the cap would make EXS negative, so it is
                                ' clamped to 0.
                                If EXS < 0 Then
                                    EXS = 0
                                End If

                                ' The premium is exempt up to EXS. Example: EXS 300 and Total
                                ' 427.50 gives Exento 300 and Gravado 127.50.
                                If EXS > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf EXS > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = EXS
                                    mCONCEPTOS.Item("21").Exento = EXS
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                ' Without annual data, the split uses the per-period cap in the
                                ' same way as the captured path in p_21.
                                If EX > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EX)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = EX
                                    mCONCEPTOS.Item("21").Exento = EX
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            'Sumatorias de exentos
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
    ''' Pays the full premium once, in the period whose comparison window contains the worker's
    ''' anniversary in the fiscal year Ejercicio. Company "003" with category "S" is sent to the
    ''' proportional calculation instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Declared outside the Try; both values are loaded from the worker's factors before use.
        Dim TOTAL_VACA_21_ As Integer = 0
        Dim TOTAL_VACA_21_ADICIONAL_ As Integer = 0

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim I21 As CLS_CONCEPTO

                            ' CategoriaFactor is compared here without Trim, unlike the check in
                            ' p_21.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                'TRABAJADORES SINDICALIZADOS YA VAN ACUMULANDO POR DIAS
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            Else
                                Dim EX As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                                ' A FechaIngreso equal to the default Date value (midnight, 1 Jan
                                ' year 1) counts as unset, so FechaAlta is used as the anniversary
                                ' base.
                                Dim FECHA As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                                ' In a non-leap period, a 29 February date moves to 28 February so
                                ' the anniversary string below is a valid date.
                                If mPERIODO.IsBisiesto = False Then
                                    If FECHA.Day.ToString = "29" And
                                    FECHA.Month.ToString = "2" Then
                                        FECHA = FECHA.AddDays(-1)
                                    End If
                                End If

                                ' Built as day/month/year and parsed later with CDate under the
                                ' current culture, so the comparison depends on a day-first date
                                ' format.
                                Dim mANIVERSARIO As String = FECHA.Day.ToString & "/" & FECHA.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                                Dim ANALISIS_FECHAS_ As Boolean = False
                                Dim FECHA_INI_COMPARA_ As Date
                                Dim FECHA_FIN_COMPARA_ As Date

                                ' "PA" compares against the period's own start and end dates and
                                ' always enables the check.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                    'Prima vacacional anual

                                    FECHA_INI_COMPARA_ = mPERIODO.FechaInicial
                                    FECHA_FIN_COMPARA_ = mPERIODO.FechaFinal
                                    ANALISIS_FECHAS_ = True

                                End If

                                ' "IM" and "FM" compare against the whole accumulation month. The
                                ' check runs only in the month's first period for "IM", or its
                                ' last period for "FM".
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                                    ' These d/M/yyyy strings are converted implicitly to Date,
                                    ' again under the current culture.
                                    FECHA_INI_COMPARA_ = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                    FECHA_FIN_COMPARA_ = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio

                                    'Primer mes
                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                        ANALISIS_FECHAS_ = True
                                    End If

                                    'Ultimo mes
                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                        ANALISIS_FECHAS_ = True
                                    End If

                                End If


                                ' f_vaca is the day count and f_pvaca the premium percentage.
                                TOTAL_VACA_21_ = mTRABAJADOR.f_vaca
                                TOTAL_VACA_21_ADICIONAL_ = mTRABAJADOR.f_pvaca

                                ' Pays when the entry date is before the window start and the
                                ' anniversary falls inside the window. Example: entry 10/03/2018,
                                ' Ejercicio 2024 and a window 01/03/2024–15/03/2024 pay. Otherwise
                                ' 21 and EX21 keep their previous values, and EX21.Total is still
                                ' added to EXEN.
                                If ANALISIS_FECHAS_ = True And
                                    FECHA < FECHA_INI_COMPARA_ And
                                    FECHA_INI_COMPARA_ <= CDate(mANIVERSARIO) And
                                    FECHA_FIN_COMPARA_ >= CDate(mANIVERSARIO) Then

                                    ' Example: 12 days × SueldoDiario 400 × 25% = 1200, and Cap1
                                    ' records the 12 days.
                                    mCONCEPTOS.Item("21").Total = TOTAL_VACA_21_ * mTRABAJADOR.SueldoDiario * (TOTAL_VACA_21_ADICIONAL_ / 100)
                                    mCONCEPTOS.Item("21").Cap1 = TOTAL_VACA_21_

                                    ' For company "009", Total becomes a daily share (Total /
                                    ' 365), stored in Cap3, multiplied by DIAS_ACUMULAR.
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then

                                        mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                        Dim DIAS_ACUMULAR As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FECHA.Day.ToString & "/" & FECHA.Month.ToString & "/" & DateTime.Now.Year)) And mPERIODO.FechaFinal >= CDate(FECHA.Day.ToString & "/" & FECHA.Month.ToString & "/" & DateTime.Now.Year)

                                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * DIAS_ACUMULAR

                                    End If

                                    Dim EXS As Double

                                    If Not mCONCEPTOSANUALES Is Nothing Then
                                        I21 = mCONCEPTOSANUALES.Item("EX21")
                                        If mPERIODO.IsAnioInicio Then
                                            EXS = EX
                                        Else
                                            ' As in the proportional method, except that both
                                            ' strings are trimmed before the comparison.
                                            If EX.ToString.Trim = I21.AcumuladoAnual.ToString.Trim Then
                                                EXS = 0
                                            Else
                                                EXS = EX - I21.AcumuladoAnual
                                            End If
                                        End If

                                        If EXS < 0 Then
                                            EXS = 0
                                        End If

                                        ' After the clamp EXS is never negative, so the three
                                        ' branches together cover every case.
                                        If EXS > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf EXS > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = EXS
                                            mCONCEPTOS.Item("21").Exento = EXS
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf EXS = 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    Else
                                        ' Without annual data, the split uses the per-period cap.
                                        ' Example: Total 2000 with cap 1500 gives EX21 1500 and
                                        ' Gravado 500.
                                        If mCONCEPTOS.Item("21").Total > EX Then
                                            mCONCEPTOS.Item("EX21").Total = EX
                                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EX)
                                            mCONCEPTOS.Item("21").Exento = EX
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        Else
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    End If
                                End If
                                'Sumatoria de exentos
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
    ''' The premium comes from captured values only. The same yearly or per-period exemption split
    ''' then runs even when 21 is not captured, and it applies to whatever Total concept 21 already
    ''' holds.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim I21 As CLS_CONCEPTO
                            Dim EX As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' Captured with Cap1: Cap1 is days, and f_pvaca is copied into Cap2 as
                            ' the percentage. Without Cap1, Cap3 is taken as the amount.
                            If mCONCEPTOS.Item("21").Capturado Then

                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If

                            End If 'Si está capturado

                            If Not mCONCEPTOSANUALES Is Nothing Then
                                I21 = mCONCEPTOSANUALES.Item("EX21")
                                Dim EXS As Double

                                If mPERIODO.IsAnioInicio Then
                                    EXS = EX
                                Else
                                    ' No string-equality test here: the remaining exemption is the
                                    ' plain difference, and the clamp below handles overuse.
                                    EXS = EX - I21.AcumuladoAnual
                                End If

                                ' Clamping keeps a negative EXS from turning into a negative
                                ' exemption.
                                If EXS < 0 Then
                                    EXS = 0
                                End If

                                ' The premium is exempt up to EXS, the same three-way split as the
                                ' proportional method.
                                If EXS > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf EXS > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = EXS
                                    mCONCEPTOS.Item("21").Exento = EXS
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                If EX > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EX)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = EX
                                    mCONCEPTOS.Item("21").Exento = EX
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            'Sumatorias de exentos
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                        End With 'mCONCEPTOSANUALES
                    End With 'mPERIODO
                End With 'mTRABAJADOR
            End With 'mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year vacation premium: when captured, Cap1 is the amount. It is added to PGR1 and
    ''' fully taxed. When not captured, the previous Total is reused.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    'PREMIO A LA PRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount. If all are zero, the
        ' previous Total stays and is still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    'GRATIFICACION DEL DIA 10 DE MAYO
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Captured Cap1 is the bonus amount, added to PGR1 with no exempt part.
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    'Descuento de Pago en Exceso
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The discount is stored as a negative Total (Cap1 300 gives −300, with Gravado −300) and
        ' is not added to PGR1.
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

    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same precedence as concept 22: the first nonzero of Cap1, Cap2 and Cap3 becomes the
        ' amount.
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

    'AYUDA DE RENTA
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Rent aid: captured Cap1 is a monthly amount, prorated by the days worked in the period.
        Try

            With mCONCEPTOS
                With mPERIODO
                    ' Days in the month of the period's start date; this is the divisor for
                    ' workers not covered by the two cases below.
                    Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                    Dim mDIAS As Double

                    ' Days credited are DVIG + DVAC + SEPD + DPEND.
                    mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                    ' The whole sum of DIASF, DIASP and DIASS is subtracted from the credited
                    ' days.
                    mDIAS -= mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total

                    With mTRABAJADOR
                        If mCONCEPTOS.Item("27").Capturado Then
                            ' Divisor: 30 for company "008", 15 for category "C", otherwise the
                            ' days in the month. Example: Cap1 3000, 15 days and a 31-day month
                            ' give 3000 / 31 × 15 ≈ 1451.61.
                            If .ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * mDIAS
                            Else
                                If .CategoriaFactor.Trim = "C" Then
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * mDIAS
                                Else
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / mDIAS_MES) * mDIAS
                                End If
                            End If

                        End If
                    End With


                    ' Added to PGR1 even when not captured, in which case the previous Total is
                    ' reused; it is fully taxed.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                    mCONCEPTOS.Item("27").Exento = 0
                    mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


End Class
