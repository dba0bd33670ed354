' Computes payroll concepts 20 through 27B for one worker and one period by reading and writing
' entries of a concepts collection keyed by code strings. Each method sets Total, Exento and
' Gravado on its concept, and most of them add Total into the "PGR1" accumulator. Vacation premium
' 21 splits its Total into an exempt part, capped at 15 times a daily reference value and
' optionally reduced by the exemption already used in the year (annual "EX21"), and a taxable
' rest. The EXEN accumulator is updated only by the three variants. Several methods read totals or
' Cap1 values left by earlier ones (20 and 20A feed 21; day counters such as DVAC, DNOM and DPEND
' feed 20, 20A and 27), so call order matters. Every method catches its exceptions and only shows
' a message box, leaving the concepts as far as they were updated.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Forms
Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

#Region "20.VACACIONES"

    '20.- Vacaciones
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 20 comes from captured days times daily salary, or a captured amount, or, when
        ' not captured, the DVAC day count; it is fully taxable and always added to PGR1.
        Try
            With mTRABAJADOR
                ' The innermost With is mCONCEPTOS, so every bare .Item below resolves to the
                ' concepts collection.
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        ' Cap1 holds days and takes precedence; Cap2 is an amount used only when
                        ' Cap1 is zero. E.g. Cap1 = 6 and SueldoDiario = 500 give Total 3000 and
                        ' DVAC.Cap1 = 6.
                        If .Item("20").Cap1 <> 0 Then 'DIAS
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario 'CALCULO DE VACACIONES
                            .Item("DVAC").Cap1 = .Item("20").Cap1 'Carga dias vacaciones
                        Else
                            .Item("20").Total = .Item("20").Cap2 'EN IMPORTE
                        End If
                    Else
                        'Cuando no se captura concepto de vacaciones se toma del concepto de DVAC 
                        If .Item("DVAC").Total > 0 Then
                            ' Here DVAC.Total is treated as a day count; storing it in 20.Cap1
                            ' makes it available to the proportional premium, which sums the Cap1
                            ' values of 20 and 20A. If DVAC.Total is zero or negative, concept 20
                            ' keeps whatever Total it already had.
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' This runs on every path, so when nothing above assigned Total, the previous
                    ' Total of 20 is still added to PGR1.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed; the caller continues with the concepts as they stood
            ' when the exception occurred.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "20A.VACACIONES PROPOCIONALES"

    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 20A is a proportional vacation amount: a factor of annual vacation days over
        ' 365, looked up by worker type and seniority, applied to paid days DNOM + DPEND (plus one
        ' day in one special case) times daily salary. It also marks concept 21 as captured, with
        ' that factor in Cap1.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The innermost With is mPERIODO, so .FechaInicial, .Categoria and .IsMesFin
                    ' are read from the period, not the worker.
                    With mPERIODO
                        'Obtener los dias del mes
                        Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim DIAS_VACACIONES As Integer
                        Dim PORCENTAJE_PRIMA_VAC As Double
                        Dim DOMINGOS_VAC As Integer = 0
                        Dim ANTIG As Integer
                        Dim DR() As DataRow
                        Dim FACTOR_VAC As Double

                        ' The extra day applies only when the month has 31 days, the period
                        ' category starts with "Q", the period closes the month, the worker type
                        ' starts with "C" and PagoConfianza is on. And does not short-circuit, so
                        ' every operand is evaluated even once one is false.
                        If DIAS_MES = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            DOMINGOS_VAC = 1
                        Else
                            DOMINGOS_VAC = 0
                        End If

                        'Vacaciones proporcionales
                        ANTIG = (DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)

                        ' Single quotes in the worker type are doubled so the DataTable.Select
                        ' filter stays a valid expression; seniority is compared as a quoted
                        ' value.
                        DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIG & "'")

                        'Cargar primero los días de vacaciones 
                        FACTOR_VAC = 0

                        ' With no matching row, FACTOR_VAC stays 0, so concept 20A gets Total 0
                        ' and concept 21 gets Cap1 0.
                        If DR.Length > 0 Then
                            DIAS_VACACIONES = DR(0)("dias_vacaciones")
                            PORCENTAJE_PRIMA_VAC = DR(0)("porcentaje_prima")
                            ' VB's / operator gives a Double even with Integer operands. E.g. 12
                            ' days gives 12 / 365 ≈ 0.032877.
                            FACTOR_VAC = (DIAS_VACACIONES / 365)
                        End If

                        'CARGA DE FACTOR VACACIONES
                        mCONCEPTOS.Item("21").Cap1 = FACTOR_VAC
                        ' Because Capturado becomes true here, a later call to the premium
                        ' dispatcher takes its captured path, where a non-zero Cap1 is multiplied
                        ' by SueldoDiario and f_pvaca / 100.
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = FACTOR_VAC
                        ' E.g. factor 0.032877, DNOM 15, DPEND 0, one extra day and SueldoDiario
                        ' 500 give 0.032877 × 16 × 500 ≈ 263.01.
                        mCONCEPTOS.Item("20A").Total = FACTOR_VAC * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + DOMINGOS_VAC) * mTRABAJADOR.SueldoDiario
                        ' Fully taxable, and unlike concept 20 it is not added to PGR1 here.
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

#End Region

#Region "21.PRIMA VACACIONAL"

    'Prima Vacacinal:
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Vacation premium 21: captured values are computed and split here. Otherwise the work
        ' goes to the variant named by TipoPrimaVacacional ("P", "A" or "C"); any other value
        ' leaves concept 21 unchanged.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The exemption cap is 15 days of either the UMA daily value or the
                        ' minimum wage, chosen by the concept's Exento_UMA flag. E.g. UMA_Diario
                        ' 100 gives 1500.
                        Dim UMA15 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        'CAPTURADO
                        If mCONCEPTOS.Item("21").Capturado = True Then
                            ' Precedence is days in Cap1, then an amount in Cap2, otherwise zero.
                            ' E.g. Cap1 10, SueldoDiario 500 and f_pvaca 25 give 10 × 500 × 0.25 =
                            ' 1250.
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then 'por dias
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then 'por importe
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If

                            ' EX21 is cleared first so a zero premium leaves no exemption from an
                            ' earlier run; in that case Exento and Gravado of 21 are not touched.
                            mCONCEPTOS.Item("EX21").Total = 0

                            If mCONCEPTOS.Item("21").Total <> 0 Then
                                ' Below the cap the whole premium is exempt; otherwise exactly the
                                ' cap is exempt and the rest is taxable. E.g. with cap 1500, a
                                ' premium of 1250 gives Exento 1250, Gravado 0, and a premium of
                                ' 2000 gives Exento 1500, Gravado 500.
                                If UMA15 > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += Max(0.0, mCONCEPTOS.Item("21").Total - UMA15)
                                    mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = UMA15
                                    mCONCEPTOS.Item("21").Exento = (UMA15)
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If


                            'CALCULADO
                        Else
                            ' The annual collection is passed on so the variant can subtract the
                            ' exemption already accumulated in the year.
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

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' The total comes from captured days, an amount or a percentage of 20 + 20A; if not
        ' captured, it is f_pvaca percent of 20 + 20A. The exemption is then the remaining annual
        ' allowance when annual data is given, or the per-period cap otherwise.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim IMPORTE_TRABAJADOR_PRIMAVAC As Double
                        Dim UMA15 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        'if era capturado
                        If mCONCEPTOS.Item("21").Capturado = True Then

                            ' Precedence is Cap1 days, Cap2 amount, Cap3 percent, otherwise zero.
                            ' E.g. 20 Total 3000, 20A Total 263 and Cap3 25 give (3000 + 263) ×
                            ' 0.25 = 815.75.
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then 'por dias
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then 'por importe
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                'Porcentaje sobre Dia 20 + Dia 20A
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                            Else
                                mCONCEPTOS.Item("21").Total = 0

                            End If
                        Else
                            'si no, lo calculamos
                            mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            ' Cap1 becomes the sum of the Cap1 values of 20 and 20A. Since the
                            ' proportional-vacation method sets 21.Capturado to true, this branch
                            ' runs after it only if that flag has since been set false.
                            mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1

                        End If

                        ' Annual mode: the remaining exemption is UMA15 in the first period of the
                        ' year, otherwise UMA15 minus the EX21 amount accumulated in the year so
                        ' far.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")

                                'ESTO AUN NO ESTABA CONSIDERADO, LUEGO LUEGO LLEGARON A INCIDENCIA
                                If mPERIODO.IsAnioInicio Then
                                    IMPORTE_TRABAJADOR_PRIMAVAC = UMA15
                                Else
                                    ' The two Doubles are compared as text; equal strings give
                                    ' zero remaining, and any other value is subtracted. E.g.
                                    ' UMA15 1500 and AcumuladoAnual 1200 leave 300.
                                    If (UMA15.ToString = .AcumuladoAnual.ToString) Then
                                        IMPORTE_TRABAJADOR_PRIMAVAC = 0 'EVITAMOS MANDAR NEGATIVOS
                                    Else
                                        IMPORTE_TRABAJADOR_PRIMAVAC = UMA15 - .AcumuladoAnual
                                    End If
                                End If

                                ' An allowance already exceeded gives a negative result, which is
                                ' clamped to zero so no negative exemption is written.
                                If IMPORTE_TRABAJADOR_PRIMAVAC < 0 Then IMPORTE_TRABAJADOR_PRIMAVAC = 0

                                ' Three cases: remaining allowance above the total makes it all
                                ' exempt; a positive allowance up to the total is exempt and the
                                ' rest is taxable; zero makes it all taxable. E.g. remaining 300
                                ' and Total 815.75 give Exento 300, Gravado 515.75.
                                If IMPORTE_TRABAJADOR_PRIMAVAC > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf IMPORTE_TRABAJADOR_PRIMAVAC > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = IMPORTE_TRABAJADOR_PRIMAVAC
                                    mCONCEPTOS.Item("21").Exento = (IMPORTE_TRABAJADOR_PRIMAVAC)
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End With
                        Else
                            ' Without annual data only the per-period cap applies. A total of zero
                            ' or less, or one at or above UMA15, falls to the else branch, where
                            ' the exemption is the total clamped to the range 0 to UMA15.
                            If UMA15 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += Max(0.0, mCONCEPTOS.Item("21").Total - UMA15)
                                mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = Min(UMA15, Max(0.0, mCONCEPTOS.Item("21").Total))
                                mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("EX21").Total)
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        ' The exemption is added to EXEN on each call, so running this method
                        ' twice in one calculation adds it twice.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The premium is paid only in the period whose date window contains this year's
        ' anniversary of entry, for f_vaca days at f_pvaca percent. Workers of company "003" with
        ' CategoriaFactor "S" are sent to the proportional variant instead.
        Dim IMPORTE_TRABAJADOR_PRIMAVAC As Double
        Dim DIAS_VACACIONES As Integer = 0
        Dim PORCENTAJE_PRIMA_VAC As Integer = 0
        Dim FECHA_ANIVERSARIO As Date
        Dim ANIVERSARIO_INGRESO As String
        Dim FECHA_INICIO As Date
        Dim FECHA_FIN As Date
        ' This stays false unless Frecuencia_PrimaVac is PA, IM or FM and the period qualifies, in
        ' which case no premium is computed in this call.
        Dim APLICA_TIPONOMINA As Boolean = False
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO


                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                            'SINDICALIZADO SE CALCULA PROPORCIONAL, APESAR DE ESTAR CONFIGURADO PARA ANIVERSARIO
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else

                            Dim UMA15 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            'PRIMA VACACIONAL ANIVERSARIO
                            FECHA_ANIVERSARIO = IIf(mTRABAJADOR.FechaIngreso = System.DateTime.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            'Validacion de año bisiesto
                            If mPERIODO.IsBisiesto = False And FECHA_ANIVERSARIO.Day.ToString = "29" And FECHA_ANIVERSARIO.Month.ToString = "2" Then
                                FECHA_ANIVERSARIO = FECHA_ANIVERSARIO.AddDays(-1)
                            End If
                            ' The anniversary is rebuilt as day/month/Ejercicio text; CDate later
                            ' parses it with the current culture, which has to read the day first.
                            ANIVERSARIO_INGRESO = FECHA_ANIVERSARIO.Day.ToString & "/" & FECHA_ANIVERSARIO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim


                            'Calculamos fecha de inicio y fin del periodo
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                FECHA_INICIO = mPERIODO.FechaInicial
                                FECHA_FIN = mPERIODO.FechaFinal
                                APLICA_TIPONOMINA = True

                            End If
                            ' IM or FM: the window is the whole accumulation month from day 1 to
                            ' Dias_Mes, paid only in the month's first period (IM) or last period
                            ' (FM).
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                FECHA_INICIO = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                FECHA_FIN = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    APLICA_TIPONOMINA = True
                                End If
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    APLICA_TIPONOMINA = True
                                End If
                            End If

                            ' PORCENTAJE_PRIMA_VAC is declared Integer, so the assigned f_pvaca is
                            ' converted to a whole number before use.
                            DIAS_VACACIONES = mTRABAJADOR.f_vaca
                            PORCENTAJE_PRIMA_VAC = mTRABAJADOR.f_pvaca

                            'CASO: INICIA PERIODO MES Y SE CONSULTO CUANDO SE CUMPLE EL ANIVERSARIO DE INGRESO ESTA EN EL MISMO MES
                            If APLICA_TIPONOMINA = True And FECHA_ANIVERSARIO < FECHA_INICIO And FECHA_INICIO <= CDate(ANIVERSARIO_INGRESO) And FECHA_FIN >= CDate(ANIVERSARIO_INGRESO) Then

                                mCONCEPTOS.Item("21").Total = DIAS_VACACIONES * mTRABAJADOR.SueldoDiario * (PORCENTAJE_PRIMA_VAC / 100)
                                mCONCEPTOS.Item("21").Cap1 = DIAS_VACACIONES

                                ' The same annual-allowance split as the proportional variant,
                                ' except here the text comparison trims both strings.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    With mCONCEPTOSANUALES.Item("EX21")


                                        'ESTO AUN NO ESTABA CONSIDERADO, LUEGO LUEGO LLEGARON A INCIDENCIA
                                        If mPERIODO.IsAnioInicio Then
                                            IMPORTE_TRABAJADOR_PRIMAVAC = UMA15
                                        Else
                                            If (UMA15.ToString.Trim = .AcumuladoAnual.ToString.Trim) Then
                                                IMPORTE_TRABAJADOR_PRIMAVAC = 0 'EVITAMOS MANDAR NEGATIVOS
                                            Else
                                                IMPORTE_TRABAJADOR_PRIMAVAC = UMA15 - .AcumuladoAnual
                                            End If
                                        End If

                                        If IMPORTE_TRABAJADOR_PRIMAVAC < 0 Then IMPORTE_TRABAJADOR_PRIMAVAC = 0

                                        If IMPORTE_TRABAJADOR_PRIMAVAC > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf IMPORTE_TRABAJADOR_PRIMAVAC > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = IMPORTE_TRABAJADOR_PRIMAVAC
                                            mCONCEPTOS.Item("21").Exento = (IMPORTE_TRABAJADOR_PRIMAVAC)
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf IMPORTE_TRABAJADOR_PRIMAVAC = 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    End With
                                Else
                                    If UMA15 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += Max(0.0, mCONCEPTOS.Item("21").Total - UMA15)
                                        mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = Min(UMA15, Max(0.0, mCONCEPTOS.Item("21").Total))
                                        mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("EX21").Total)
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If

                            ' This runs even when no premium was computed in this period, adding
                            ' whatever EX21.Total already holds to EXEN.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' The captured variant computes the total from captured days at f_pvaca percent or from
        ' the amount in Cap3. When the concept is not captured, the existing Total is kept and
        ' only the exemption split is redone.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim IMPORTE_TRABAJADOR_PRIMAVAC As Double
                        Dim UMA15 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        'if era capturado
                        If mCONCEPTOS.Item("21").Capturado = True Then

                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                'Se captura por dias
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                            Else
                                'Se captura importe
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3

                            End If

                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")

                                'ESTO AUN NO ESTABA CONSIDERADO, LUEGO LUEGO LLEGARON A INCIDENCIA
                                If mPERIODO.IsAnioInicio Then
                                    IMPORTE_TRABAJADOR_PRIMAVAC = UMA15
                                Else
                                    ' There is no text-equality shortcut here; an allowance
                                    ' exceeded by the accumulated amount goes negative and is
                                    ' clamped to zero on the next step.
                                    IMPORTE_TRABAJADOR_PRIMAVAC = UMA15 - .AcumuladoAnual
                                End If

                                If IMPORTE_TRABAJADOR_PRIMAVAC < 0 Then IMPORTE_TRABAJADOR_PRIMAVAC = 0

                                If IMPORTE_TRABAJADOR_PRIMAVAC > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf IMPORTE_TRABAJADOR_PRIMAVAC > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = IMPORTE_TRABAJADOR_PRIMAVAC
                                    mCONCEPTOS.Item("21").Exento = (IMPORTE_TRABAJADOR_PRIMAVAC)
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End With
                        Else
                            If UMA15 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += Max(0.0, mCONCEPTOS.Item("21").Total - UMA15)
                                mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("21").Total)
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = Min(UMA15, Max(0.0, mCONCEPTOS.Item("21").Total))
                                mCONCEPTOS.Item("21").Exento = (mCONCEPTOS.Item("EX21").Total)
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        ' As in the other variants, the exemption is added to EXEN on every call.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "21A.DEDUCCIONES VACACIONES EJERCICIOS ANTERIORES"

    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 21A takes captured Cap1 as its Total, or keeps its existing Total when not
        ' captured; it is fully taxable and added to PGR1.
        Try
            With mCONCEPTOS
                'EJERCICIOS ANTERIORES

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
#End Region

#Region "22.PREMIO X PRODUCTIVIDAD"

    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capturado is not checked: the first non-zero of Cap1, Cap2 and Cap3 becomes Total, and
        ' if all are zero the existing Total is kept. The result is fully taxable and added to
        ' PGR1.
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

#End Region

#Region "23.GRATIFICACION 10% MAYO"
    'Gratificacion 10% Mayo

    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 becomes Total; otherwise the existing Total is kept. Either way it is
        ' fully taxable and added to PGR1.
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

#End Region

#Region "24.DESCUENTO PAGOS EN EXCESO"

    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The captured amount is stored negated, e.g. Cap1 200 gives Total and Gravado -200.
        ' Unlike the other concepts here, it is not added to PGR1.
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

#End Region

#Region "25.INCENTIVO"
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as concept 22: the first non-zero of Cap1, Cap2 and Cap3, otherwise the
        ' existing Total, fully taxable and added to PGR1.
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
#End Region

#Region "27.AYUDA RENTA"
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The captured monthly amount in Cap1 is prorated over the days the worker earns it. The
        ' divisor depends on company and category, and the result is fully taxable and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Calendar days of the period's starting month; used only as the default
                        ' divisor.
                        Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DiasConGasolina As Double

                        ' Eligible days are DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP +
                        ' DIASS. E.g. 15 + 0 + 0 + 0 − 1 = 14.
                        DiasConGasolina = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)
                        DiasConGasolina = DiasConGasolina - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        ' Divisor 30 applies to company "008" before the category is checked, 15
                        ' to CategoriaFactor "C", otherwise the month's day count. E.g. Cap1 3000,
                        ' 14 days and divisor 15 give 2800. When not captured, the existing Total
                        ' is kept.
                        If mCONCEPTOS.Item("27").Capturado = True Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 30 * DiasConGasolina
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'Confianza
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 15 * DiasConGasolina
                            Else
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / DIAS_MES * DiasConGasolina
                            End If
                        End If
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

#Region "27B.AYUDA GASOLINA"
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 becomes Total; otherwise the existing Total is kept. Either way it is
        ' fully taxable and added to PGR1.
        Try
            With mCONCEPTOS

                If .Item("27B").Capturado = True Then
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
#End Region

End Class
