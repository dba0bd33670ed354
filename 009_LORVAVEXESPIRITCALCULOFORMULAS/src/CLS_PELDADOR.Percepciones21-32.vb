' Calculates one worker's perception concepts for one payroll period by reading and writing
' entries of a concept collection keyed by string codes such as "21", "30" or "EX30". Each method
' sets a concept's Total from captured values (Cap1, Cap2, Cap3) or from worker, period,
' settlement and global parameter data in gPARAMS02, then splits that Total into Exento and
' Gravado. Several methods add with += to shared accumulator concepts (PGR1, PGR2, EXEN), so
' calling a method twice in one calculation adds its amount twice. Any exception is caught, shown
' in a message box and swallowed, so the caller goes on with whatever values were set before the
' failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELDADOR
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "Propiedades"
#End Region

#Region "METODOS"
    ''' <summary>
    ''' Pays concept "21" only when the hire anniversary of the current exercise falls inside the
    ''' configured window and the hire date is before that window. The amount is vacation days ×
    ''' daily salary × premium percentage, both looked up by worker type and seniority year. The
    ''' exempt part is capped at 15 days of the UMA or minimum wage basis, less what EX21 already
    ''' accumulated this year when annual concepts are given.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Integers: values read from the table are converted on assignment, and both stay 0 when
        ' no table row matches, which makes the total 0.
        Dim Dias_Prima_Vac_Ant, Porcentaje_Prima_Vac_Ant, Monto_Prima_Vac_Server As Integer
        Dim TBL_INTEG() As DataRow
        Dim tAntiguedad, FechaIngreso As Date
        Dim SUELDO_DIARIO As Double
        Dim config_frecuenciafactor As String, config_fechafactor As Date

        Dim mStartDate As Date
        Dim mEndDate As Date

        Dim EXENTO_ANUAL_ANT As Double
        Dim isRango As Boolean = False

        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' Annual exempt ceiling for this concept: 15 days of UMA_Diario when the concept
                ' is flagged Exento_UMA, otherwise 15 days of the minimum wage; e.g. UMA_Diario
                ' 100 gives 1500.
                EXENTO_ANUAL_ANT = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                ' A Date compared to Nothing tests for the default date, so an unset hire date
                ' falls back to FechaAlta.
                FechaIngreso = IIf(TRAB.FechaIngreso = Nothing, TRAB.FechaAlta, TRAB.FechaIngreso)

                ' In non-leap years a 29 February hire date is moved to the 28th, so that the
                ' anniversary built next is a valid date.
                If Not PERIODO.IsBisiesto And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                    FechaIngreso = FechaIngreso.AddDays(-1)
                End If

                ' This is the anniversary in the current exercise, built as a Date.
                config_fechafactor = New Date(PERIODO.Ejercicio, FechaIngreso.Month, FechaIngreso.Day)

                ' "PA": the window is the payroll period itself, so every period is eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mStartDate = PERIODO.FechaInicial : mEndDate = PERIODO.FechaFinal : isRango = True
                End If
                ' "IM" and "FM": the window is the whole accumulation month, but it is enabled
                ' only in the month's first period (IM) or its last period (FM), so the month is
                ' tested once.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    Dim config_ultimodia_actual As String

                    ' The month's bounds are built as Dates too.
                    mStartDate = New Date(PERIODO.Ejercicio, PERIODO.MesAcumula, 1)
                    ' Dias_Mes is used as the month's last day; the trip through a string does not
                    ' change the number.
                    config_ultimodia_actual = CStr(PERIODO.Dias_Mes)
                    mEndDate = New Date(PERIODO.Ejercicio, PERIODO.MesAcumula, CInt(config_ultimodia_actual))

                    If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then isRango = True
                    If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then isRango = True
                End If

                ' Example: hired 2015-03-10, exercise 2024, PA period 2024-03-04 to 2024-03-17;
                ' the anniversary 2024-03-10 lies inside and the hire date precedes the start, so
                ' it pays. A worker hired inside the window is excluded. When this test fails, 21
                ' and EX21 are left as they were.
                If isRango = True And FechaIngreso < mStartDate And mStartDate <= config_fechafactor And mEndDate >= config_fechafactor Then
                    Monto_Prima_Vac_Server = 0

                    '----------------------- NUEVO ESQUEMA ----------------------------------
                    Dim anios As Double = DateDiff(DateInterval.Day, FechaIngreso, PERIODO.FechaInicial.AddMonths(-2)) / 365
                    anios = Decimal.Truncate(New Decimal(anios))
                    anios += 1


                    ' The filter is built as text; antiguedad is compared as a quoted number such
                    ' as '9', and only the first matching row is used.
                    TBL_INTEG = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & anios & "'")
                    If TBL_INTEG.Length > 0 Then
                        Dias_Prima_Vac_Ant = TBL_INTEG(0)("dias_vacaciones")
                        Porcentaje_Prima_Vac_Ant = TBL_INTEG(0)("porcentaje_prima")
                    End If

                    ' Example: 12 days, daily salary 500, 25 percent gives 12 × 500 × 0.25 = 1500.
                    .Item("21").Total = Dias_Prima_Vac_Ant * TRAB.SueldoDiario * (Porcentaje_Prima_Vac_Ant / 100)


                    ' With annual concepts, the exempt room is the ceiling less EX21's annual
                    ' accumulation. Without them, the full ceiling applies and any excess is added
                    ' to PGR1.
                    If Not ConceptosAnuales Is Nothing Then
                        '*********************************************************************************
                        '|   COMO SE MANEJA EXENTO CAPTURA : TOTAL_CONCEPTOANT - (TOTAL_EXENTO_CONCEPTOANT)
                        '*********************************************************************************
                        Dim EXEN_CAPTURADO_ANUAL As Double


                        Dim mConcepto As CLS_CONCEPTO = ConceptosAnuales("EX21")
                        ' In the year's first period the whole ceiling is available whatever the
                        ' accumulation holds. Otherwise the ceiling and the accumulation are
                        ' compared as text, and an exact match leaves no room. Example: ceiling
                        ' 1500 and accumulated 600 leave 900.
                        If PERIODO.IsAnioInicio Then
                            EXEN_CAPTURADO_ANUAL = EXENTO_ANUAL_ANT
                        ElseIf EXENTO_ANUAL_ANT.ToString.Trim = mConcepto.AcumuladoAnual.ToString.Trim Then
                            EXEN_CAPTURADO_ANUAL = 0
                        Else
                            EXEN_CAPTURADO_ANUAL = EXENTO_ANUAL_ANT - mConcepto.AcumuladoAnual
                        End If

                        ' Clamps the room at 0 when the accumulation already exceeds the ceiling.
                        If EXEN_CAPTURADO_ANUAL < 0 Then EXEN_CAPTURADO_ANUAL = 0

                        ' Room larger than the payment makes all of it exempt; positive room
                        ' smaller than the payment is exempt and the rest is taxed. Example: total
                        ' 1500 and room 900 give Exento 900 and Gravado 600. In these branches the
                        ' taxed part is recorded only in Gravado, and PGR1 is not changed.
                        If EXEN_CAPTURADO_ANUAL > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf EXEN_CAPTURADO_ANUAL > 0 Then
                            mCONCEPTOS.Item("EX21").Total = EXEN_CAPTURADO_ANUAL
                            mCONCEPTOS.Item("21").Exento = EXEN_CAPTURADO_ANUAL
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf EXEN_CAPTURADO_ANUAL = 0 Then
                            mCONCEPTOS.Item("EX21").Total = 0
                            mCONCEPTOS.Item("21").Exento = 0
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    Else
                        ' Example: total 2000 and ceiling 1500 give EX21 1500, PGR1 +500 and
                        ' Gravado 500. A zero or negative total takes the else branch, where
                        ' Exento equals Total.
                        If .Item("21").Total > EXENTO_ANUAL_ANT And .Item("21").Total > 0 Then
                            .Item("EX21").Total = EXENTO_ANUAL_ANT
                            .Item("PGR1").Total += .Item("21").Total - EXENTO_ANUAL_ANT

                            .Item("21").Exento = EXENTO_ANUAL_ANT
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total

                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If

                ' Runs whether or not the anniversary branch ran, so EXEN receives EX21's current
                ' Total on every call.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            ' Shows the error and swallows it; concepts keep the values already written, e.g. when
            ' a concept key is missing from the collection.
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only concept "21A": Cap1 days × daily salary × Cap2 percent when both are nonzero,
    ''' else Cap3 as a fixed amount, else the existing Total is kept. Example: Cap1 10, Cap2 25 and
    ''' daily salary 400 give 1000. The whole amount goes to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("21A").Capturado Then
                    If (.Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0) Then
                        .Item("21A").Total = .Item("21A").Cap1 * TRAB.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If

                ' Added to PGR1 even when the concept was not captured, using whatever Total it
                ' already holds.
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "22": a captured value is taken as the amount. Otherwise it pays 10 percent of the
    ''' daily salary per eligible day, but only when SUNE is positive, the payroll type is neither
    ''' "4" nor "5", the daily salary exceeds the minimum wage and the category is "C". Example:
    ''' daily 300 and 14 days give 420. When any test fails, Total keeps its previous value.
    ''' </summary>
    Public Overridable Function p_22_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim tDiasNoLaborados, tAusentismos, tAusentismo_Calc As Double
                Dim mDiasPremioProduccion As Double
                Dim mConcepto As CLS_CONCEPTO = .Item("22")

                ' Sum of the day concepts counted as not worked.
                tDiasNoLaborados = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIAST").Total + _
                                mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total

                ' Eligible days are the worked-day concepts less the non-worked days. The result
                ' is not clamped and can be negative.
                tAusentismos = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + _
                                mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total - tDiasNoLaborados

                tAusentismo_Calc = tAusentismos
                If mConcepto.Capturado Then
                    mConcepto.Total = mConcepto.Cap1
                Else
                    mDiasPremioProduccion = tAusentismo_Calc

                    If mCONCEPTOS("SUNE").Total > 0 Then
                        If TRAB.ClaveTipoNomina.Trim <> "4" And TRAB.ClaveTipoNomina.Trim <> "5" Then
                            If TRAB.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                                If TRAB.CategoriaFactor = "C" Then
                                    .Item("22").Total = TRAB.SueldoDiario * mDiasPremioProduccion * 0.1
                                End If
                            End If
                        End If
                    End If
                End If

                mConcepto.Exento = 0
                mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_22_PremioProduccion : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "22A" uses a narrower set of day concepts than "22": only DAUS, DIPE and DIASS are
    ''' subtracted, and DVAC is not counted. It pays 350 per period, prorated by eligible days, to
    ''' category "S" workers whose position code is in the list.
    ''' </summary>
    Public Overridable Function p_22A_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                Dim tDiasNoLaborados, tAusentismos, tAusentismo_Calc As Double
                Dim mDiasPremioProduccion As Double
                Dim mConcepto As CLS_CONCEPTO = .Item("22A")

                tDiasNoLaborados = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIASS").Total
                tAusentismos = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DPEND").Total - tDiasNoLaborados

                tAusentismo_Calc = tAusentismos
                If mConcepto.Capturado Then
                    mConcepto.Total = mConcepto.Cap1
                Else
                    mDiasPremioProduccion = tAusentismo_Calc
                    ' Wrapping both the list and the code in commas makes only whole codes match,
                    ' so a code that merely contains a listed code does not qualify.
                    If TRAB.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0204C,1103,1104,0319B,0319C,0204B,0204B,", "," & TRAB.ClavePuesto.Trim & ",") > 0 Then
                        ' Example: a 14-day period with 12 eligible days gives 350 / 14 × 12 =
                        ' 300.
                        .Item("22A").Total = (350 / PERIODO.Dias) * mDiasPremioProduccion
                    End If
                End If

                mConcepto.Exento = 0
                mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_22A_PremioProduccion : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "24" starts from the day count of the company's next period for this payroll type,
    ''' subtracts the non-worked day concepts, clamps the result at 0, and pays 24 per day to
    ''' categories "S" and "C" unless the period key is "3". Example: 15 days with 2 absent gives 13
    ''' × 24 = 312.
    ''' </summary>
    Public Overridable Function p_24_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS

                Dim mPeriodoSig As CLS_PERIODO
                ' The next period is looked up by payroll type and company key, and only its Dias
                ' is used.
                mPeriodoSig = CLS_PERIODO.GetPeriodoActualSiguienteEmpresa(mPERIODO.TipoNomina.ToString.Trim, TRAB.ClaveCompania.Trim)

                Dim tDiasNoLaborados, tAusentismos, tAusentismo_Calc As Double
                Dim mDiasPremioProduccion As Double
                Dim DiasAusentismo As Double = mPeriodoSig.Dias
                Dim mConcepto As CLS_CONCEPTO = .Item("24")
                tDiasNoLaborados = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + _
                                   mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total + mCONCEPTOS("DDESC").Total + _
                                    mCONCEPTOS("DIPE").Total
                DiasAusentismo = DiasAusentismo - tDiasNoLaborados
                ' A negative day count would produce a negative payment, so it is clamped to 0.
                DiasAusentismo = IIf(DiasAusentismo < 0, 0, DiasAusentismo)
                If mConcepto.Capturado Then
                    mConcepto.Total = mConcepto.Cap1
                Else
                    mDiasPremioProduccion = DiasAusentismo
                    If TRAB.CategoriaFactor = "S" Or TRAB.CategoriaFactor = "C" Then
                        If mPERIODO.Clave.Trim <> "3" Then
                            .Item("24").Total = 24 * mDiasPremioProduccion
                        End If
                    End If
                End If

                mConcepto.Exento = 0
                mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_24_PremioProduccion : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured concept "27" takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all are
    ''' zero. When it is not captured, Total is left as it is. It is fully taxed and is not added to
    ''' any accumulator.
    ''' </summary>
    Public Function p_27_Intereses(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mConcepto As CLS_CONCEPTO = .Item("27")

                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                End If

                mConcepto.Exento = 0
                mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_27_Intereses : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "29" uses the same first-nonzero selection as p_27_Intereses, with full taxation and
    ''' no accumulator.
    ''' </summary>
    Public Function p_29_OtrasPercep(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mConcepto As CLS_CONCEPTO = .Item("29")

                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                End If

                mConcepto.Exento = 0
                mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_29_OtrasPercep : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "30": Cap1 is a day count multiplied by the daily salary, both when captured and
    ''' when not; a captured Cap2 is a fixed amount. The exempt part is 30 days of the UMA or
    ''' minimum wage basis less EX30's annual accumulation, and the taxed excess is added to PGR2.
    ''' </summary>
    Public Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Example: UMA_Diario 100 gives 3000; with 1000 already accumulated, 2000 remains. A
            ' total of 5000 then gives EX30 2000, PGR2 +3000 and Gravado 3000.
            Dim mMontoExcento30 As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mMontoExcento30 -= mANUALES("EX30").AcumuladoAnual
            mMontoExcento30 = IIf(mMontoExcento30 < 0, 0, mMontoExcento30)

            '------------------- Aguinaldo maximo exento PI ------------------------
            If mCONCEPTOS("30").Total > mMontoExcento30 Then
                mCONCEPTOS("EX30").Total = mMontoExcento30
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mMontoExcento30
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' EX30 equals the total here, so this adds 0 to PGR2.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional concept "30" for a termination settlement. A captured Cap1 or Cap2 is used
    ''' directly as the amount and is not multiplied by the salary as in p_30_Aguinaldo. Otherwise
    ''' earned days are computed from days worked, stored in Cap1, and priced at the daily salary.
    ''' The exempt split matches p_30_Aguinaldo but never touches PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim TRAB As CLS_TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    Dim FECHA_INI_CALCULF, FECHA_FIN_CALCULF As Date
                    Dim DIAS_AGUINALDO_DIARIO As Double
                    Dim DIAS_TRABAJADOS As Integer

                    Dim tMontoAgui30 As Double

                    ' Accrual starts on 1 January of the year of the termination date,
                    ' or on the hire date if that is later.
                    FECHA_INI_CALCULF = CDate("01" & "/" & "01" & "/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= FECHA_INI_CALCULF Then FECHA_INI_CALCULF = mFINIQUITO.FechaIngreso

                    Dim mRowAusAgui() As System.Data.DataRow
                    Dim tTBL_AUSAGUI As DataTable
                    Dim sTipoAusentismo As String
                    Dim ausentismosCount As Integer = 0
                    tTBL_AUSAGUI = TRAB.GetAusentismos
                    If Not tTBL_AUSAGUI Is Nothing Then
                        ' Inclusive date range in DataTable literal syntax, types F, P, X and S;
                        ' each matching row counts as one absent day, so two rows on the same date
                        ' subtract two days.
                        sTipoAusentismo = "(fecha_ausentismo>=#" & Format(FECHA_INI_CALCULF, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN (" & "'" & "F" & "','" & "P" & "','" & "X" & "','" & "S" & "'))"
                        mRowAusAgui = tTBL_AUSAGUI.Select(sTipoAusentismo)

                        ausentismosCount = mRowAusAgui.Length
                    End If

                    FECHA_FIN_CALCULF = mFINIQUITO.FechaBaja

                    ' Inclusive day count less absences. Example: 2024-01-01 to 2024-06-30 gives
                    ' 181 + 1 = 182; with 2 absences, 180.
                    DIAS_TRABAJADOS = DateDiff(DateInterval.Day, FECHA_INI_CALCULF, FECHA_FIN_CALCULF) + 1 - ausentismosCount

                    ' Earned days per calendar day, e.g. 15 / 365 = 0.0411. With 180 days that is
                    ' 7.397 days, and at a daily salary of 400 the amount is 2958.9.
                    DIAS_AGUINALDO_DIARIO = TRAB.PrestacionAguinaldo / 365

                    tMontoAgui30 = DIAS_AGUINALDO_DIARIO * DIAS_TRABAJADOS * TRAB.SueldoDiario
                    .Item("30").Cap1 = DIAS_AGUINALDO_DIARIO * DIAS_TRABAJADOS
                    .Item("30").Total = tMontoAgui30
                End If

                Dim mMontoExcento30 As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                mMontoExcento30 -= mANUALES("EX30").AcumuladoAnual
                mMontoExcento30 = IIf(mMontoExcento30 < 0, 0, mMontoExcento30)

                ' A ceiling of 0 makes the whole amount taxed. A positive ceiling caps Exento, and
                ' a total at or below the ceiling is fully exempt.
                If .Item("30").Total > mMontoExcento30 And mMontoExcento30 > 0 Then
                    .Item("EX30").Total = mMontoExcento30
                    .Item("30").Exento = mMontoExcento30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mMontoExcento30 And mMontoExcento30 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mMontoExcento30 = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            ' Reports the error and swallows it, leaving partly updated concepts.
            System.Windows.Forms.MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "31": a captured value takes the first nonzero Cap. The exempt ceiling is 15 days of
    ''' the UMA or minimum wage basis with no annual accumulation subtracted, and the excess goes to
    ''' PGR2. Example: ceiling 1500 and total 4000 give EX31 1500, PGR2 +2500 and Gravado 2500.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mMontoExcento31 As Double
        ' Declared outside the Try so the Catch can report the last step reached.
        Dim paso As String
        Try

            paso = "1"

            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                paso = "2"
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                paso = "3"
                ' Recomputed on every call; uncaptured totals keep their earlier value but are
                ' still split here.
                mMontoExcento31 = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                paso = "4"
                If .Item("31").Total > mMontoExcento31 Then
                    .Item("EX31").Total = mMontoExcento31
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    paso = "5"
                    .Item("31").Exento = mMontoExcento31
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    paso = "6"
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    paso = "7"
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    paso = "8"
                End If
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_31_PTU_PAGO_() " & paso & " : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "31A": a captured Cap3 is a fixed amount, otherwise Cap1 × Cap2. The whole amount is
    ''' added to PGR2 and fully taxed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                .Item("PGR2").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_31A_COMPENSACION_PTU_() : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "31B" ignores the Capturado flag: the first nonzero Cap becomes the Total, and when
    ''' all are zero the existing Total is kept. It is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total += .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_31B_GARANTIA_PTU_() : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "32": a captured Cap1 is priced in days at the daily salary, while Cap2 and Cap3 are
    ''' fixed amounts. Otherwise the settlement supplies, in priority order, a direct seniority
    ''' amount, months × 30 days, indemnity days, or seniority days, with Cap1 always left holding
    ''' the day count. Exento, Gravado and the accumulators are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim mConcepto As CLS_CONCEPTO = .Item("32")

                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Converts the amount back to days, e.g. 45000 / 500 = 90.
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Example: 3 months gives 90 days, and at a daily salary of 500 the total
                        ' is 45000.
                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mConcepto.Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        mConcepto.Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            Dim mes As String
            mes = "p_32_Indemnizacion : "
            System.Windows.Forms.MessageBox.Show(mes & ex.Message)
        End Try
    End Function
#End Region
End Class
