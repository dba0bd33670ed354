' Calculates payroll concepts 20 to 27 (vacation pay, vacation premium, bonuses, an excess-payment
' discount and rent aid) by reading and writing entries of a concept collection keyed by code
' strings. Each function reads a concept's capture fields (Capturado, Cap1 to Cap3), sets its
' Total, splits it into Exento and Gravado, and most add to shared running totals such as "PGR1"
' (taxable base) and "EXEN" (exempt). Call order matters: p_20A writes Cap1 of concept 21 and
' marks it captured, and the proportional premium reads the totals of 20 and 20A.
' p_21_PRIMA_VACACIONAL_ either computes a captured premium itself or dispatches to the
' proportional, anniversary or captured variant by company and parameters. Every function catches
' its own exceptions and shows them in a message box, so a failure can leave a concept partly
' updated while the run continues.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC20 As CLS_CONCEPTO
            Dim mTRA As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS


            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS

            ' Captured with days in Cap1 gives days × daily wage, e.g. 6 × 450 = 2700, and copies
            ' the days to DVAC.Cap1. Captured with Cap1 = 0 takes Cap2 as the amount. When not
            ' captured, the period's DVAC days are used; if DVAC is zero, Total keeps whatever
            ' value it already had.
            With mCON.Item("20") 'Vacaciones
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRA.SueldoDiario 'Dias capturados x sueldo diario
                        mCON.Item("DVAC").Cap1 = .Cap1
                    Else
                        .Total = .Cap2 'Importe capturado
                    End If
                Else 'Dias de vacaciones del periodo
                    If mCON.Item("DVAC").Total > 0 Then
                        .Total = mTRA.SueldoDiario * mCON.Item("DVAC").Total
                        .Cap1 = mCON.Item("DVAC").Total
                    End If
                End If

                ' Added to PGR1 on every path, so the whole vacation amount counts as taxable.
                mCON.Item("PGR1").Total += .Total 'Acumula los conceptos gravables. REFERENCIA BASE
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_20_VACACIONES_: " & exc.Message)
        End Try
    End Function

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '////PROCESO ////
        Try
            'Proporción sobre el SALARIO INTEGRADO
            'Filtro por antiguedad del trabajador sobre la tabla de integracion
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO

            ' mAniosBisiestos holds the number of days in the month of the period's start date,
            ' from 28 to 31.
            Dim mAniosBisiestos As Integer = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)
            Dim mMensualTrab As Integer
            Dim mDiasdelAnio As Decimal
            Dim mDiasVacaciones As Integer
            Dim mProporVac As Double

            Dim mPRows() As DataRow
            Dim mPorcentajeVacac As Double = 0
            Dim mIndice As Integer
            Dim mAjustePersonal As Integer = 0

            ' One extra day is added to the day base only when all of these hold: the month has 31
            ' days, the period category starts with "Q", the period closes the month, the worker
            ' type starts with "C", and PagoConfianza is on.
            If mAniosBisiestos = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mAjustePersonal = 1

            ' Completed years at the period end, and the +1 makes the first year 1. Example:
            ' hired in December 2020, period ending January 2021 gives 0 + 1 = 1.
            mMensualTrab = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The seniority number is concatenated into the filter as quoted text. Only the first
            ' matching row is used. With no match, the proportion stays 0 and both 21.Cap1 and
            ' 20A.Total become 0.
            mPRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mMensualTrab & "'")
            mProporVac = 0

            If mPRows.Length > 0 Then
                mDiasVacaciones = mPRows(0).Item("dias_vacaciones")
                mPorcentajeVacac = mPRows(0).Item("porcentaje_prima")
                ' VB "/" yields a Double, so 12 vacation days give 12 / 365 ≈ 0.032877.
                mProporVac = (mDiasVacaciones / 365)  'Proporción
            End If

            ' Marking concept 21 as captured, with Cap1 set to this proportion, makes a later
            ' p_21_PRIMA_VACACIONAL_ call take its captured branch. There, Cap1 is multiplied by
            ' the daily wage and f_pvaca percent.
            mCON.Item("21").Cap1 = mProporVac
            mCON.Item("21").Capturado = True


            'Asignar la proporcion vacacional 
            mCON.Item("20A").Cap1 = mProporVac
            ' Proportion × (payroll days + pending days + adjustment) × daily wage. For example,
            ' 0.032877 × (15 + 0 + 1) × 500 ≈ 263.01.
            mCON.Item("20A").Total = mProporVac * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total + mAjustePersonal) * mTRA.SueldoDiario

            ' Fully taxable. Unlike concept 20, this amount is not added to PGR1 here.
            mCON.Item("20A").Exento = 0
            mCON.Item("20A").Gravado = mCON.Item("20A").Total

        Catch exc As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & exc.Message)
        End Try

    End Function

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Prima Vacacional
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCONA As CLS_COLLECTION_CONCEPTOS


            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCONA = mCONCEPTOSANUALES


            ' The yearly exemption cap is 15 daily UMA or 15 daily minimum wages, chosen by
            ' concept 21's Exento_UMA flag. For example, a UMA of 100 gives 1500.
            Dim mExencion As Double = IIf(mCON.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            With mCON.Item("21") 'Prima Vacacional
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Cap1 days × daily wage × f_pvaca percent, e.g. 6 × 500 × 25 / 100 = 750.
                        ' If Cap1 and Cap2 are both zero, the premium is 0.
                        .Total = .Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' EX21 is reset here, so rerunning this branch does not pile up exempt amounts
                    ' in EX21.
                    With mCON.Item("EX21") 'Acumular los conceptos exentos (Salarios)
                        .Total = 0
                        If mCON.Item("21").Total <> 0 Then
                            ' When the cap exceeds the premium, all of it is exempt (total 750,
                            ' cap 1500 gives exempt 750, taxable 0). Otherwise exactly the cap is
                            ' exempt (total 2000 gives exempt 1500, taxable 500).
                            If mExencion > mCON.Item("21").Total Then
                                .Total = mCON.Item("21").Total
                                mCON.Item("PGR1").Total += (mCON.Item("21").Total - mExencion)
                                mCON.Item("21").Exento = mCON.Item("21").Total
                                mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                            Else
                                .Total = mExencion
                                mCON.Item("21").Exento = mExencion
                                mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                            End If
                        End If
                    End With
                Else
                    'Recalculos segun tipo de Prima Vacacional que se maneja en cada compañia
                    If mTRA.ClaveCompania.Trim = "003" And mTRA.CategoriaFactor.Trim = "C" Then
                        ' Company 003 with CategoriaFactor "C" always goes to the anniversary
                        ' rule, whatever TipoPrimaVacacional says. Company 003 with any other
                        ' category gets no calculation on this path.
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, mCON, mCONA)
                    End If

                    ' Other companies choose by TipoPrimaVacacional: "P", "A" or "C". Any other
                    ' value leaves concept 21 untouched.
                    If mTRA.ClaveCompania.Trim <> "003" Then 'las demas companias parametrizadas
                        If gPARAMS02.TipoPrimaVacacional = "P" Then 'Pago Proporcional del Anio
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCON, mCONA)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then 'Pago como Aniversario
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, mCON, mCONA)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then 'Pago de Prima Capturada (Prevision Social)
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, mCON, mCONA)
                        End If
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & exc.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Prima Vacacional
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCONA As CLS_COLLECTION_CONCEPTOS


            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCONA = mCONCEPTOSANUALES

            Dim mExencion As Double = IIf(mCON.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'PRIMA VACACIONAL
            With mCON.Item("21")
                ' Captured values are tried in order: Cap1 as days, Cap2 as an amount, then Cap3
                ' as a percent of vacation pay (20 + 20A). For example, (2700 + 263) × 25 / 100 =
                ' 740.75.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = (mCON.Item("20").Total + mCON.Item("20A").Total) * (.Cap3 / 100)
                    Else
                        .Total = 0
                    End If
                Else
                    ' Not captured: f_pvaca percent of the vacation pay already computed by
                    ' concepts 20 and 20A, so those must run first in the same calculation. Cap1
                    ' records their combined days plus proportion.
                    .Total = (mCON.Item("20").Total + mCON.Item("20A").Total) * (mTRA.f_pvaca / 100)
                    .Cap1 = (mCON.Item("20").Cap1 + mCON.Item("20A").Cap1)
                End If

                'Validar exento.
                Dim mACumuladoExento As Double
                Dim mTotalExento As Double
                ' With annual concepts present, the exemption is what remains of the yearly cap.
                ' It is the full cap in the year's first period; otherwise it is the cap minus the
                ' EX21 accumulated so far, and 0 when both values have the same text form. For
                ' example, cap 1500 with 1000 accumulated leaves 500.
                If mCONA IsNot Nothing Then 'Es Nomina XML. Validar exento Anual.
                    With mCONA.Item("EX21")
                        If mPER.IsAnioInicio Then
                            mTotalExento = mExencion
                        Else
                            If mExencion.ToString = .AcumuladoAnual.ToString Then
                                mTotalExento = 0
                            Else
                                mTotalExento = mExencion - .AcumuladoAnual
                            End If
                        End If
                        ' Clamped so that an accumulated exemption above the cap gives no
                        ' exemption rather than a negative one.
                        If mTotalExento < 0 Then mTotalExento = 0
                        ' Continuing the example, a remaining 500 against a premium of 740.75
                        ' makes 500 exempt and 240.75 taxable. A remaining amount larger than the
                        ' premium exempts the whole premium.
                        If mTotalExento > mCON.Item("21").Total Then
                            mCON.Item("EX21").Total = mCON.Item("21").Total
                            mCON.Item("21").Exento = mCON.Item("21").Total
                            mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                        Else
                            If mTotalExento > 0 Then
                                mCON.Item("EX21").Total = mTotalExento
                                mCON.Item("21").Exento = mTotalExento
                                mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                            Else
                                mCON.Item("EX21").Total = 0
                                mCON.Item("21").Exento = 0
                                mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                            End If
                        End If
                    End With
                Else
                    If mExencion > mCON.Item("21").Total Then
                        mCON.Item("EX21").Total = mCON.Item("21").Total
                        mCON.Item("PGR1").Total += (mCON.Item("21").Total - mExencion)
                        mCON.Item("21").Exento = mCON.Item("21").Total
                        mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                    Else
                        mCON.Item("EX21").Total = mExencion
                        mCON.Item("21").Exento = mExencion
                        mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                    End If
                End If
            End With
            ' EXEN is added to, never reset, so each call adds this concept's exemption again.
            mCON.Item("EXEN").Total += mCON.Item("EX21").Total
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & exc.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCONA As CLS_COLLECTION_CONCEPTOS
            Dim mEX21 As CLS_CONCEPTO

            Dim mAniosAnt As Integer = 0
            Dim mPorAnios As Integer = 0
            Dim mTotalExento As Double

            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCONA = mCONCEPTOSANUALES

            ' CategoriaFactor is compared without Trim here. The delegated proportional function
            ' makes its own EXEN addition, and Exit Function skips the one at the end of this
            ' function.
            If mTRA.ClaveCompania.Trim = "003" And mTRA.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCON, mCONA)
                Exit Function
            End If
            Dim mExencion As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A hire date equal to the default Date value (midnight of year 1) means it is unset,
            ' so the registration date FechaAlta is used instead.
            Dim mFechaIngreso As Date = IIf(mTRA.FechaIngreso = #12:00:00 AM#, mTRA.FechaAlta, mTRA.FechaIngreso)

            'año Bisiesto
            If Not mPER.IsBisiesto And mFechaIngreso.Day.ToString = "29" And mFechaIngreso.Month.ToString = "2" Then
                ' In a non-leap period, a February 29 hire date moves to February 28 so that the
                ' anniversary text built next forms a real date in the fiscal year.
                mFechaIngreso = mFechaIngreso.AddDays(-1)
            End If

            ' The anniversary in the fiscal year, built as day/month/year text. The later
            ' comparisons convert it to a Date, which assumes a culture that reads day first.
            Dim mFechaEjercicio As String = mFechaIngreso.Day.ToString & "/" & mFechaIngreso.Month.ToString & "/" & mPER.Ejercicio.ToString.Trim
            Dim mFecInicial As Date
            Dim mFecFinal As Date
            Dim mEvalua As Boolean = False

            ' "PA" uses the payroll period itself as the window and is always evaluated.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFecInicial = mPER.FechaInicial
                mFecFinal = mPER.FechaFinal
                mEvalua = True
            End If

            ' "IM" and "FM" widen the window to the whole accumulation month, but evaluate only in
            ' that month's first or last period respectively. Any other frequency leaves mEvalua
            ' False, so no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                mFecInicial = "1" & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio
                mFecFinal = mPER.Dias_Mes & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio
                If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mEvalua = True
                If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mEvalua = True
            End If

            mAniosAnt = mTRA.f_vaca
            mPorAnios = mTRA.f_pvaca

            'cuando el trabajador ingreso antes del periodo y el aniversario cae en el periodo
            If mEvalua = True And mFechaIngreso < mFecInicial And (mFecInicial <= mFechaEjercicio) And (mFecFinal >= mFechaEjercicio) Then
                'Años cumplidos al aniversario
                Dim mAniosPago As Double = Convert.ToDouble(System.Decimal.Truncate(DateDiff(DateInterval.Day, mFechaIngreso, mPER.FechaInicial.AddMonths(-2)) / 365))
                ' Reached only when evaluation applies, the hire date is before the window start,
                ' and the anniversary lies inside the window. The premium is f_vaca × daily wage ×
                ' f_pvaca percent, e.g. 12 × 500 × 25 / 100 = 1500.
                mCON.Item("21").Total = mAniosAnt * mTRA.SueldoDiario * (mPorAnios / 100)
                mCON.Item("21").Cap1 = mAniosAnt
                'en el FINIQUITO
                If mTRA.ClaveCompania.Trim = "009" Then
                    ' For company 009 the premium is turned into a daily share, Total / 365, kept
                    ' in Cap3 and then multiplied by mdiasDif.
                    mCON.Item("21").Cap3 = mCON.Item("21").Total / 365
                    Dim mdiasDif As Integer = (DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFechaIngreso.Day.ToString & "/" & mFechaIngreso.Month.ToString & "/" & Date.Now.Year)) And (mPER.FechaFinal >= CDate(mFechaIngreso.Day.ToString & "/" & mFechaIngreso.Month.ToString & "/" & Date.Now.Year)))
                    mCON.Item("21").Total = (mCON.Item("21").Cap3 * mdiasDif)
                End If

                'Validar exento.
                Dim mACumuladoExento As Double
                ' Same remaining-annual-cap logic as the proportional rule, except that the text
                ' comparison trims both values.
                If mCONA IsNot Nothing Then 'Es Nomina XML. Validar exento Anual.
                    With mCONA.Item("EX21")
                        If mPER.IsAnioInicio Then
                            mTotalExento = mExencion
                        Else
                            If mExencion.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                mTotalExento = 0
                            Else
                                mTotalExento = mExencion - .AcumuladoAnual
                            End If
                        End If
                        If mTotalExento < 0 Then mTotalExento = 0
                        ' After the clamp the remaining exemption is never negative, so one of
                        ' these branches always sets EX21, Exento and Gravado.
                        If mTotalExento > mCON.Item("21").Total Then
                            mCON.Item("EX21").Total = mCON.Item("21").Total
                            mCON.Item("21").Exento = mCON.Item("21").Total
                            mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                        Else
                            If mTotalExento > 0 Then
                                mCON.Item("EX21").Total = mTotalExento
                                mCON.Item("21").Exento = mTotalExento
                                mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                            ElseIf mTotalExento = 0 Then
                                mCON.Item("EX21").Total = 0
                                mCON.Item("21").Exento = 0
                                mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                            End If
                        End If
                    End With
                Else
                    ' Without annual data the cap applies per period, and only the part above it
                    ' is added to PGR1. For example, 2000 − 1500 puts 500 into PGR1.
                    If mExencion > mCON.Item("21").Total Then
                        mCON.Item("EX21").Total = mCON.Item("21").Total
                        mCON.Item("21").Exento = mCON.Item("21").Total
                        mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                    Else
                        mCON.Item("EX21").Total = mExencion
                        mCON.Item("PGR1").Total += (mCON.Item("21").Total - mExencion)
                        mCON.Item("21").Exento = mExencion
                        mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                    End If
                End If
            End If
            ' Runs even when the anniversary did not fall in the window. In that case EX21 still
            ' holds whatever earlier value it had.
            mCON.Item("EXEN").Total += mCON.Item("EX21").Total
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & exc.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Prima Vacacional
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCONA As CLS_COLLECTION_CONCEPTOS


            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCONA = mCONCEPTOSANUALES

            Dim mExencion As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'PRIMA VACACIONAL
            With mCON.Item("21")
                ' Only a captured premium is computed. Cap2 is overwritten with f_pvaca before
                ' days × wage × percent is applied. Without days, Cap3 is taken as the amount.
                ' When not captured, Total keeps its earlier value.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Cap2 = mTRA.f_pvaca
                        .Total = .Cap1 * mTRA.SueldoDiario * (.Cap2 / 100)
                    Else
                        .Total = .Cap3
                    End If
                End If
            End With

            If mCONA IsNot Nothing Then 'Es Nomina XML. Validar exento Anual.
                With mCONA.Item("EX21")
                    Dim mTotalExento As Double
                    If mPER.IsAnioInicio Then
                        mTotalExento = mExencion
                    Else
                        ' No text-equality shortcut here: the remaining cap is simply the cap
                        ' minus the accumulated annual EX21, clamped at 0 below.
                        mTotalExento = mExencion - .AcumuladoAnual
                    End If
                    If mTotalExento < 0 Then mTotalExento = 0
                    If mTotalExento > mCON.Item("21").Total Then
                        mCON.Item("EX21").Total = mCON.Item("21").Total
                        mCON.Item("21").Exento = mCON.Item("21").Total
                        mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                    Else
                        If mTotalExento > 0 Then
                            mCON.Item("EX21").Total = mTotalExento
                            mCON.Item("21").Exento = mTotalExento
                            mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                        Else
                            mCON.Item("EX21").Total = 0
                            mCON.Item("21").Exento = 0
                            mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                        End If
                    End If
                End With
            Else
                ' Per-period cap when there is no annual collection: a premium under the cap is
                ' fully exempt, and otherwise exactly the cap is exempt.
                If mExencion > mCON.Item("21").Total Then
                    mCON.Item("EX21").Total = mCON.Item("21").Total
                    mCON.Item("PGR1").Total += (mCON.Item("21").Total - mExencion)
                    mCON.Item("21").Exento = mCON.Item("21").Total
                    mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                Else
                    mCON.Item("EX21").Total = mExencion
                    mCON.Item("21").Exento = mExencion
                    mCON.Item("21").Gravado = mCON.Item("21").Total - mCON.Item("21").Exento
                End If
            End If
            mCON.Item("EXEN").Total += mCON.Item("EX21").Total
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & exc.Message)
        End Try
    End Function

    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FINIQUITOS
        Try
            'Prima Vacacional Ejercicios Anteriores
            Dim mCON As CLS_COLLECTION_CONCEPTOS


            mCON = mCONCEPTOS

            ' A captured amount comes from Cap1. When not captured, the existing Total is kept,
            ' and it is still added to PGR1 as fully taxable.
            With mCON.Item("21A") 'Prima Vacacional Ejercicios Anteriores
                If .Capturado Then
                    .Total = .Cap1
                End If
                mCON.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & exc.Message)
        End Try
    End Function

    'Concepto 22 Premio por productividad
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Premio por productividad
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS

            ' Capturado is not checked here. The first nonzero of Cap1, Cap2, Cap3 becomes the
            ' amount (Cap1 0, Cap2 300 gives 300). If all three are zero, Total keeps its earlier
            ' value.
            With mCON.Item("22")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                mCON.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & exc.Message)
        End Try
    End Function

    'Concepto 23 Gratificacion 10 de mayo
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Gratificacion
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS

            ' Same pattern as concept 21A: Cap1 when captured, then fully taxable and added to
            ' PGR1.
            With mCON.Item("23")
                If .Capturado Then
                    .Total = .Cap1
                End If
                mCON.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & exc.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Descuento por pago en exceso
            Dim mCON As CLS_COLLECTION_CONCEPTOS

            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS

            With mCON.Item("24")
                ' Stored as a negative amount (Cap1 200 gives −200), so Gravado is negative too.
                ' It is not added to PGR1.
                If .Capturado Then .Total = .Cap1 * -1
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & exc.Message)
        End Try
    End Function

    'Incentivo
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Incentivo
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS

            ' Same first-nonzero choice among Cap1, Cap2 and Cap3 as concept 22, fully taxable.
            With mCON.Item("25")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                mCON.Item("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & exc.Message)
        End Try
    End Function

    'Ayuda para pago de renta, proporcional a los dias laborados
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mTRA As CLS_TRABAJADORc

            Dim mDiasIncap As Double
            Dim mAniosIsBisues As Integer

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRA = mTRABAJADOR

            ' mAniosIsBisues holds the number of days in the month of the period's start date.
            mAniosIsBisues = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)

            ' Days counted for the aid: DVIG + DVAC + SEPD + DPEND, minus DIASF + DIASP + DIASS. A
            ' negative result makes the aid negative.
            mDiasIncap = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
            mDiasIncap = mDiasIncap - (mCON.Item("DIASF").Total + mCON.Item("DIASP").Total + mCON.Item("DIASS").Total)
            With mCON.Item("27")
                If .Capturado Then
                    ' The captured monthly amount in Cap1 is prorated by these days. The divisor
                    ' is 30 for company 008, 15 for category "C", and the days in the month for
                    ' everyone else; the company check wins over the category. For example, 3000 /
                    ' 31 × 14 ≈ 1354.84.
                    If mTRA.ClaveCompania.Trim = "008" Then
                        .Total = .Cap1 / 30 * mDiasIncap
                    ElseIf mTRA.CategoriaFactor.Trim = "C" Then
                        .Total = .Cap1 / 15 * mDiasIncap
                    Else
                        .Total = (.Cap1 / mAniosIsBisues) * mDiasIncap
                    End If
                End If


                ' Added to PGR1 even when not captured, using whatever Total the concept already
                ' held.
                mCON.Item("PGR1").Total += .Total

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & exc.Message)
        End Try
    End Function

#End Region

End Class
