' Computes the payroll earnings for concept codes 20 through 27 on a worker's concept collection:
' vacation pay, proportional vacation pay, vacation premium, prior-year premium, productivity
' bonus, a gratification, an overpayment discount, an incentive and rent support. Each method
' reads captured inputs (Capturado, Cap1 to Cap3) plus worker and period data, writes a concept's
' Total and splits it into Exento and Gravado. Several methods also add into the shared
' accumulator concepts PGR1 and EXEN, and p_20A_ prepares concept 21's captured inputs. The
' vacation premium entry point hands off to a proportional, anniversary or captured variant, and
' the proportional variant reads the totals of 20 and 20A, so those must run first. Every method
' catches its own exceptions and shows them in a message box instead of passing them to the
' caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_VARS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO
    '----------------------------PERCEPCIONES ---------------------------------------------
    '**********************************************************************************************
    '**********************************************************************************************
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '------------------------------------------------------------------------------------------
            With mTRABAJADOR
                With mCONCEPTOS
                    '--------- DIAS DE VACACIONES A PAGAR -------------------
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC's Cap1, so the vacation-days
                            ' concept shows the days that were paid.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without capture, the total of the vacation-days concept DVAC drives the
                        ' pay. If DVAC is zero or negative, Total of 20 keeps whatever value it
                        ' already had.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' Adds whatever Total now holds into PGR1, including a Total that no branch
                    ' above assigned.
                    .Item("PGR1").Total += .Item("20").Total
                    '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                    .Item("20").Exento = 0
                    ' The whole amount is taxable: Exento is forced to zero, so Gravado always
                    ' equals Total.
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' The Function declares no return type and never sets a result, so callers get Nothing
            ' whether or not an error was shown.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '----------------------------20.VACACIONES -----------------------------------------
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim dias As Integer
                    Dim mesesDevengados As Integer
                    ' dias is the number of days in the month of the period's start date. Here it
                    ' serves only the condition below, where a 31-day month qualifies.
                    dias = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                    mesesDevengados = 0
                    ' Adds one extra unit to the day count used below, but only when all of these
                    ' hold: the month has 31 days, the period category starts with Q, the period
                    ' closes its month, the worker type starts with C and gPARAMS02.PagoConfianza
                    ' is on.
                    If dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mesesDevengados = 1
                    End If
                    Dim antiguedad As Integer
                    ' The year of service in progress: the completed years to the period's end,
                    ' plus 1. Example: hired December 2020, period ending January 2021, gives 1.
                    antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim dvacas As Double, vacaciones_prima() As DataRow
                    ' Looks up the integration-factor row for the worker type and the current
                    ' service year. Single quotes in the type are doubled so the DataTable filter
                    ' string stays well-formed.
                    vacaciones_prima = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                    dvacas = 0
                    ' dvacas is the vacation days earned per calendar day. For example, 12 days a
                    ' year gives 12/365, about 0.0329. With no matching row it stays 0, which
                    ' makes 20A's Total zero.
                    If vacaciones_prima.Length > 0 Then
                        Dim dvac As Integer, prima As Double
                        ' A null column value makes the conversion throw, and the catch below
                        ' reports it.
                        dvac = CInt(vacaciones_prima(0)("dias_vacaciones"))
                        prima = CDbl(vacaciones_prima(0)("porcentaje_prima"))
                        dvacas = dvac / 365
                    End If
                    ' Marks concept 21 as captured, with Cap1 set to the daily rate. A later
                    ' p_21_PRIMA_VACACIONAL_ call then takes its captured branch and multiplies
                    ' this Cap1 by the daily salary and the f_pvaca percent. When dvacas is 0,
                    ' that call falls through to Cap2.
                    .Item("21").Cap1 = dvacas
                    .Item("21").Capturado = True
                    .Item("20A").Cap1 = dvacas
                    ' Proportional vacation pay is the rate times the days (DNOM plus DPEND plus
                    ' the extra unit) times the daily salary. Example: a rate of 12/365, 15 days
                    ' and a salary of 365 give 180.
                    .Item("20A").Total = dvacas * (.Item("DNOM").Total + .Item("DPEND").Total + mesesDevengados) * mTRABAJADOR.SueldoDiario
                    ' The proportional vacation amount is fully taxable. Unlike concept 20, it is
                    ' not added to PGR1 here.
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------
    '----------------------------21 PRIMA VACACIONALES -----------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim UMA_15 As Double
            ' The exemption cap is fifteen times the daily UMA when concept 21 is flagged
            ' Exento_UMA, and otherwise fifteen times gPARAMS02.SalarioMinimoDf. Example: a daily
            ' UMA of 100 gives a cap of 1500.
            UMA_15 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
            '------- 21.PRIMA VACACIONAL ------ '' 
            With mCONCEPTOS
                ' A captured premium is priced here directly: Cap1 days times the daily salary
                ' times the f_pvaca percent, else Cap2 as a fixed amount, else zero. Example: 6
                ' days, a salary of 500 and 25 percent give 750.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If
                    ' EX21 is reset first, so it carries only this period's exempt amount. When
                    ' Total is not positive, EX21 stays zero and concept 21's Exento and Gravado
                    ' are not touched.
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 AndAlso .Item("21").Total <> 0 Then
                        ' Below the cap the whole premium is exempt. At or above the cap, exactly
                        ' the cap is exempt and the rest is taxable. Example: a cap of 1500 and a
                        ' premium of 2000 give Exento 1500 and Gravado 500.
                        If UMA_15 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - UMA_15
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = UMA_15
                            .Item("21").Exento = UMA_15
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Without capture, company 003 with category factor C uses the anniversary
                    ' routine, and company 003 with any other factor computes nothing here. Other
                    ' companies choose by gPARAMS02.TipoPrimaVacacional: P is proportional, A is
                    ' anniversary and C is captured. Any other value leaves concept 21 untouched.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim() <> "003" Then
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
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dvpagar As Double, ex21 As CLS_CONCEPTO
            Dim UMA_15 As Double
            ' Same cap rule as in p_21_PRIMA_VACACIONAL_: fifteen daily UMA or fifteen minimum
            ' wages, depending on Exento_UMA.
            UMA_15 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured inputs are tried in order. Cap1 gives days times salary times the
                    ' percent, Cap2 gives a fixed amount, and Cap3 gives a percentage applied to
                    ' the vacation pay in 20 plus 20A.
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else
                            If .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                If .Item("21").Cap3 <> 0 Then '..está en capturado
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                    'Cap1 es el numero de dias
                                Else
                                    .Item("21").Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' Without capture, the premium is the f_pvaca percent of the totals of 20
                        ' and 20A, so those concepts must already be computed in the same run.
                        ' Cap1 records the combined days. Example: 2000 plus 180 at 25 percent
                        ' gives 545.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If
                    '----------PRIMA VACACIONAL EXENTA LIMITE DEL SALARIO MINIMO DEL 15
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        ex21 = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            dvpagar = UMA_15
                        Else
                            ' The cap and the accumulated amount are compared by their string
                            ' forms. When they match, the year's exemption is treated as used up.
                            If UMA_15.ToString = ex21.AcumuladoAnual.ToString Then
                                dvpagar = 0
                            Else
                                dvpagar = UMA_15 - ex21.AcumuladoAnual
                            End If
                        End If
                        ' An accumulated amount above the cap would make the remainder negative,
                        ' so it is clamped to zero.
                        If dvpagar < 0 Then
                            dvpagar = 0
                        End If
                        ' If the remainder exceeds the premium, the whole premium is exempt. If
                        ' the remainder is positive but not larger, exactly the remainder is
                        ' exempt. Otherwise the premium is fully taxable. Example: a remainder of
                        ' 300 and a premium of 545 give Exento 300 and Gravado 245.
                        If dvpagar > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If dvpagar > 0 Then
                                .Item("EX21").Total = dvpagar
                                .Item("21").Exento = dvpagar
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data, the premium is split against the per-period cap
                        ' alone, as in the captured branch of p_21_PRIMA_VACACIONAL_.
                        If UMA_15 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - UMA_15 'pasa a gravable 23/11/2006
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = UMA_15
                            .Item("21").Exento = UMA_15
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    ' Adds this period's exempt premium into EXEN on both the annual and the
                    ' per-period paths.
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ex21 As CLS_CONCEPTO, dvpagar As Double
            ' FechaVigorAniv is text, and it is compared with Date values further down.
            Dim FechaVacacionAniv As Date, FechaVigorAniv As String
            Dim FechaInicialFrecuencia As Date, FechaFinalFrecuencia As Date, BanderaFrecuencia As Boolean = False
            Dim DiasVacaciones As Integer = 0
            Dim PorcentajePrimaVacacional As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Company 003 with category factor S is sent to the proportional routine, and
                    ' this method returns at once. That routine adds to EXEN itself, so the
                    ' addition at the end of this method is skipped.
                    If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                        'rutina proporcional
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Exit Function
                    End If
                    Dim UMA_15 As Double
                    UMA_15 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                    ' The anniversary is based on FechaIngreso, or on FechaAlta when FechaIngreso
                    ' holds the default date.
                    FechaVacacionAniv = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    With FechaVacacionAniv
                        ' In a non-leap period, a 29 February anniversary moves back to 28
                        ' February, so the date built for the exercise year exists.
                        If mPERIODO.IsBisiesto = False Then
                            If .Day.ToString() = "29" And .Month.ToString() = "2" Then
                                FechaVacacionAniv = .AddDays(-1)
                            End If
                        End If
                    End With

                    ' Builds this year's anniversary as day/month/year text. The comparisons below
                    ' convert it with the current culture, so they depend on day-first parsing.
                    FechaVigorAniv = FechaVacacionAniv.Day.ToString & "/" & FechaVacacionAniv.Month.ToString & "/" & mPERIODO.Ejercicio.ToString().Trim

                    ' Sets the payment window. PA uses the period's own dates and always enables
                    ' payment. IM and FM use the whole accumulation month and enable payment only
                    ' in that month's first (IM) or last (FM) period. Any other setting leaves the
                    ' flag false, so nothing is paid.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then 'Frecuencia Anual 
                        FechaInicialFrecuencia = mPERIODO.FechaInicial
                        FechaFinalFrecuencia = mPERIODO.FechaFinal
                        BanderaFrecuencia = True
                    End If

                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        ' The month window runs from day 1 to Dias_Mes of MesAcumula. The text is
                        ' converted to Date under the current culture.
                        FechaInicialFrecuencia = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        FechaFinalFrecuencia = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio

                        If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            BanderaFrecuencia = True
                        End If
                        If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            BanderaFrecuencia = True
                        End If
                    End If
                    DiasVacaciones = mTRABAJADOR.f_vaca
                    PorcentajePrimaVacacional = mTRABAJADOR.f_pvaca
                    ' The premium is paid only when the window is active, the hire date is before
                    ' the window start and this year's anniversary falls inside the window.
                    ' Example: for a hire on 10 March of an earlier year with FM and month 3, the
                    ' window is 1 to 31 March, so the last March period pays.
                    If BanderaFrecuencia = True And FechaVacacionAniv < FechaInicialFrecuencia And FechaInicialFrecuencia <= FechaVigorAniv And FechaFinalFrecuencia >= FechaVigorAniv Then
                        Dim Antigu As Double
                        Antigu = Decimal.Truncate(DateDiff(Microsoft.VisualBasic.DateInterval.Day, FechaVacacionAniv, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                        ' The premium is f_vaca days times the daily salary times the f_pvaca
                        ' percent. The percent is held in an Integer, so a fractional f_pvaca is
                        ' rounded. Example: 12 days, a salary of 400 and 25 percent give 1200.
                        .Item("21").Total = DiasVacaciones * mTRABAJADOR.SueldoDiario * (PorcentajePrimaVacacional / 100)
                        .Item("21").Cap1 = DiasVacaciones
                        If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                            ' For company 009, Cap3 holds the premium per calendar day, and Total
                            ' is then rebuilt as that rate times dias_aniv.
                            .Item("21").Cap3 = .Item("21").Total / 365
                            Dim dias_aniv As Integer
                            dias_aniv = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate("16/01/2014"), CDate(FechaVacacionAniv.Day.ToString() & "/" & FechaVacacionAniv.Month.ToString() & "/" & DateTime.Now.Year)) And mPERIODO.FechaFinal >= CDate(FechaVacacionAniv.Day.ToString() & "/" & FechaVacacionAniv.Month.ToString() & "/" & DateTime.Now.Year)

                            .Item("21").Total = .Item("21").Cap3 * dias_aniv

                        End If

                        '------------ SE PAGAN LOS PRIMEROS 15 SM PORQUE ES EXENTO
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            ' The remaining exemption is computed as in the proportional routine.
                            ' Because dvpagar is clamped to be non-negative, the three branches
                            ' below cover every case.
                            ex21 = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                dvpagar = UMA_15
                            Else
                                If UMA_15.ToString.Trim = ex21.AcumuladoAnual.ToString.Trim Then
                                    dvpagar = 0
                                Else
                                    dvpagar = UMA_15 - ex21.AcumuladoAnual
                                End If
                            End If
                            If dvpagar < 0 Then
                                dvpagar = 0
                            End If
                            If dvpagar > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf dvpagar > 0 Then
                                .Item("EX21").Total = dvpagar
                                .Item("21").Exento = dvpagar
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf dvpagar = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        Else
                            ' Without annual data, a premium above the cap has exactly the cap
                            ' exempt, and the excess is added to PGR1. Example: a premium of 2000
                            ' and a cap of 1500 give Exento 1500 and add 500 to PGR1.
                            If .Item("21").Total > UMA_15 Then
                                .Item("EX21").Total = UMA_15
                                .Item("PGR1").Total += .Item("21").Total - UMA_15 'pasa a gravable 23/11/2006
                                .Item("21").Exento = UMA_15
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' Runs whether or not a premium was paid this period, and adds EX21's current
                    ' Total into EXEN.
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dvpagar As Double, ex21 As CLS_CONCEPTO
            Dim UMA_15 As Double
            UMA_15 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only captured input sets Total here. With Cap1 days, f_pvaca is stored into
                    ' Cap2 and used as the percent. Otherwise Cap3 is taken as a fixed amount. An
                    ' uncaptured concept keeps its existing Total. Example: Cap1 of 6, a salary of
                    ' 500 and f_pvaca of 25 give 750.
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                        Else
                            .Item("21").Total = .Item("21").Cap3
                        End If
                    End If
                    '----------PRIMA VACACIONAL EXENTA LIMITE DEL SALARIO MINIMO DEL 15
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        ex21 = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            dvpagar = UMA_15
                        Else
                            ' There is no equality check on the accumulated amount here. The
                            ' difference is only clamped at zero below.
                            dvpagar = UMA_15 - ex21.AcumuladoAnual
                        End If
                        If dvpagar < 0 Then
                            dvpagar = 0
                        End If
                        If dvpagar > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf dvpagar > 0 Then
                            .Item("EX21").Total = dvpagar
                            .Item("21").Exento = dvpagar
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data, a positive premium under the cap is fully exempt.
                        ' In every other case the cap itself is recorded as the exempt amount.
                        If UMA_15 > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - UMA_15 'pasa a gravable 23/11/2006
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = UMA_15
                            .Item("21").Exento = UMA_15
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    ' Adds EX21's Total into EXEN, as the other premium variants do.
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------
    '----------------------------21A P VACACIONAL EJER ANTERIOR----------------- ------
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            '-------------- 21A.- P VACACIONAL EJER ANTERIOR -------'
            With mCONCEPTOS
                ' The prior-year premium comes only from captured Cap1. An uncaptured concept
                ' keeps its current Total. The whole amount is added to PGR1 and is fully taxable.
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------
    '----------------------------22 PREMIO X PRODUCTIVIDAD --------------------------
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'se pasa a gravable total 
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If
                ' The bonus is added to PGR1 in full and is fully taxable.
                .Item("PGR1").Total += .Item("22").Total
                '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------
    '----------------------------23 GRATIFICACION 10 MAYO----------------------------
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 becomes the gratification's Total. The amount is added to PGR1
                ' and is fully taxable.
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total
                '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------
    '----------------------------24 DESCUENTO POR PAGO EN EXCESO---------------------
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured Cap1 is stored negated, so a capture of 300 gives a Total and
                ' Gravado of −300. Unlike the neighbouring concepts, it is not added to PGR1.
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------
    '----------------------------25 INCENTIVO-----------------------------
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'se pasa a gravable total 
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    If .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        If .Item("25").Cap3 <> 0 Then
                            .Item("25").Total = .Item("25").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("25").Total
                '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------27AYUDA RENTA--------- EXENTO  DE SEP A DIC ---------------
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'AYUDA PARA RENTA - EXENTO de Sep. a Dic.
            '-----------------1================================
            Dim dias As Integer
            Dim dias_pagar As Double
            With mPERIODO
                With mCONCEPTOS
                    ' The number of days in the month of the period start. It is the divisor for
                    ' workers outside company 008 whose category factor is not C.
                    dias = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                    ' Payable days are the effective days (DVIG), vacation days, SEPD and pending
                    ' days, minus the DIASF, DIASP and DIASS days.
                    dias_pagar = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    dias_pagar -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    ' The captured Cap1 is prorated by payable days. Company 008 divides it by 30,
                    ' category factor C divides it by 15, and others divide by the month's actual
                    ' days. Example: Cap1 of 3000, a 30-day month and 15 payable days give 1500
                    ' for other workers, or 3000 with factor C.
                    If .Item("27").Capturado Then
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then '--- se queda con el calculo de quincenas
                            .Item("27").Total = ((.Item("27").Cap1 / 30) * dias_pagar)
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then '--- es confianza, se queda igual
                                .Item("27").Total = ((.Item("27").Cap1 / 15) * dias_pagar)
                            Else
                                .Item("27").Total = ((.Item("27").Cap1 / dias) * dias_pagar)
                            End If
                        End If
                    End If
                    ' The whole rent support amount is added to PGR1 and marked taxable, since
                    ' Exento is set to zero.
                    .Item("PGR1").Total += .Item("27").Total
                    '-----PARTE EXENTA  TODO GRAVAADO 20/11/2006 ------
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
End Class
