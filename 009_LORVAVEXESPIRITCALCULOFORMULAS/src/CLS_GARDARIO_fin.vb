' Extends CLS_GARDARIO with routines that fill the Total, Exento, Gravado and Cap1 fields of
' entries in a concept collection keyed by code, plus a driver, ProcesarCalculoFiniquito, that
' runs them with inherited routines in a fixed order. Every routine reads and writes the same
' mCONCEPTOS collection, so later steps see totals left by earlier ones. The overtime routine adds
' taxable amounts to PGR1 and sets the EX entries, and d_51_ISPT_FIN_ later reads PGR1 to compute
' tax. Most routines let a captured entry (Capturado with Cap1, Cap2 or Cap3) replace the computed
' value. Each routine defined here catches its own exceptions and reports them in a message box,
' so a failure in one of them does not stop the steps after it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Public Class CLS_GARDARIO_fin
    Inherits CLS_GARDARIO
    ''' <summary>
    ''' Does nothing beyond the implicit base constructor call. All state comes from the arguments
    ''' passed to each routine.
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 and splits each one into exempt and taxable parts.
    ''' Concepts 10, 17 and 18 share a single exemption cap, taken in that order: 17 may use only
    ''' what EX10 left, and 18 only what EX10 and EX17 left. The taxable parts are added to PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADOR
            With mCONCEPTOS
                Trabajador = mTRABAJADOR
                ' INICIA - ASIGNADA DE CAPTURA
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Taken from concept 10's Cap1 and reused for the caps of 17 and 18. For example,
                ' Cap1 = 6 gives 1 and Cap1 = 12 gives 2, which doubles the cap.
                Dim xNumEx As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim FactorExentoUMA As Double
                Dim FactorExento As Double

                ' If Cap1 and Cap2 are both nonzero, or both zero, neither assignment below runs
                ' and Total stays at the 0 set above. The exempt split still runs on that 0.
                If mCONCEPTOS("10").Capturado = True Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Example: SueldoDiario 400 gives 400 / 8 * 2 = 100 per unit, and Cap1 = 6
                        ' gives a Total of 600.
                        .Item("10").Total = (Trabajador.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    FactorExentoUMA = IIf(mCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a base of 100 with xNumEx 1 gives a cap of 500. With xNumEx 2 the
                    ' cap is 1000.
                    FactorExento = FactorExentoUMA * 5 * xNumEx
                    ' When the daily salary is at or below the chosen base, the whole total is
                    ' exempt, Gravado is 0 and nothing is added to PGR1.
                    If Trabajador.SueldoDiario <= FactorExentoUMA Then
                        mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= FactorExento Then
                        mCONCEPTOS("EX10").Total = .Item("10").Total / 2
                        mCONCEPTOS("PGR1").Total += .Item("10").Total / 2
                        mCONCEPTOS("10").Exento = .Item("10").Total / 2
                        mCONCEPTOS("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        mCONCEPTOS("EX10").Total = FactorExento
                        mCONCEPTOS("PGR1").Total += (.Item("10").Total - FactorExento)
                        mCONCEPTOS("10").Exento = FactorExento
                        mCONCEPTOS("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                ' Concept 11 uses only Cap1, at three times the rate, and is wholly taxable. For
                ' example, 400 / 8 * 3 = 150 per unit, times Cap1 = 4, is 600, all of it added to
                ' PGR1.
                If mCONCEPTOS("11").Capturado = True Then
                    .Item("11").Total = (Trabajador.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    mCONCEPTOS("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                Dim FactorExento1 As Double
                'aqui inicia el calculo del 17
                If mCONCEPTOS("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, there is no division by 8 here. Example: SueldoDiario
                        ' 400 with Cap1 = 2 gives 1600.
                        .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    FactorExentoUMA = IIf(mCONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    FactorExento1 = FactorExentoUMA * 5 * xNumEx
                    If Trabajador.SueldoDiario <= FactorExentoUMA Then
                        mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf ((mCONCEPTOS("17").Total / 2) + mCONCEPTOS("EX10").Total) <= FactorExento1 Then
                        mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total / 2
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("17").Total / 2
                        mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total / 2
                        mCONCEPTOS("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        mCONCEPTOS("EX17").Total = FactorExento1 - mCONCEPTOS("EX10").Total
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("17").Total - mCONCEPTOS("EX17").Total
                        mCONCEPTOS("17").Exento = FactorExento1 - mCONCEPTOS("EX10").Total
                        mCONCEPTOS("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                End If

                'AQUI INICIA EL CALCULO DEL 18 HORAS EXTRAS
                If mCONCEPTOS("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    FactorExentoUMA = IIf(mCONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    FactorExento1 = FactorExentoUMA * 5 * xNumEx
                    If Trabajador.SueldoDiario <= FactorExentoUMA Then
                        mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The remaining cap is now reduced by both EX10 and EX17 before half of 18
                        ' is tested against it.
                        If ((mCONCEPTOS("18").Total / 2) + mCONCEPTOS("EX10").Total + mCONCEPTOS("EX17").Total) <= FactorExento1 Then
                            mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total / 2
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("18").Total / 2
                            mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total / 2
                            mCONCEPTOS("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            mCONCEPTOS("EX18").Total = FactorExento1 - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("18").Total - mCONCEPTOS("EX18").Total
                            mCONCEPTOS("18").Exento = FactorExento1 - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                            mCONCEPTOS("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' This runs only in the above-base branch and raises only EX18's Total.
                        ' The 18 Exento and Gravado values and the amount added to PGR1 keep the
                        ' values computed above.
                        If mCONCEPTOS("EX18").Total <= 0 Then
                            mCONCEPTOS("EX18").Total = 0.01
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 32. When captured, it takes the first nonzero value among Cap1 (days times the
    ''' daily salary), Cap2 and Cap3, and uses 0 if all are zero. When not captured, it derives both
    ''' Cap1 (days) and Total from the settlement record.
    ''' </summary>
    Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mFINIQUITO As CLS_FINIQUITO)
        'se agrega indemnizacion
        Try
            Dim xConcepto As CLS_CONCEPTO = mCONCEPTOS("32")
            With xConcepto
                If xConcepto.Capturado = True Then
                    If xConcepto.Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' The settlement fields are checked in the order amount, months, days. If all
                    ' three are zero, both Cap1 and Total keep their earlier values.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Turns the amount back into days. An amount of 12000 with a salary of 400
                        ' gives Cap1 = 30.
                        .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. For example, 3 months at a salary of 400
                        ' gives Cap1 = 90 and a Total of 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same captured-first pattern as concept 32, but fills concept 32A. The uncaptured
    ''' path reads the Antiguedad amount, months and days fields of the settlement record instead of
    ''' the Indemnizacion ones.
    ''' </summary>
    Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim xConcepto As CLS_CONCEPTO = mCONCEPTOS("32A")
            With xConcepto
                If xConcepto.Capturado = True Then
                    If xConcepto.Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 33 using a daily rate capped at twice the value returned by GetSalarioMinimo_.
    ''' The captured path multiplies Cap1 by the capped rate. The uncaptured path multiplies the
    ''' capped rate by the settlement's PrimaAntiguedad and the worker's Antiguedad.
    ''' </summary>
    Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'aqui se agrega la validacion para tener la misma salida del concepto
        Try
            Dim xConcepto As CLS_CONCEPTO = mCONCEPTOS("33")
            With xConcepto
                Dim SMG_Diario As Double

                ' Fetched before branching, so the captured and computed paths use the same cap.
                SMG_Diario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If xConcepto.Capturado = True Then
                    If xConcepto.Cap1 <> 0 Then
                        ' Example: with SMG_Diario 200 the cap is 400. A salary of 500 uses 400,
                        ' while a salary of 350 uses 350.
                        If mTRABAJADOR.SueldoDiario > (SMG_Diario * 2) Then
                            .Total = .Cap1 * (SMG_Diario * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Example: SMG_Diario 200, salary 500, PrimaAntiguedad 12 and Antiguedad 5
                    ' give 400 * 12 * 5 = 24000. Cap1 records PrimaAntiguedad either way.
                    If mTRABAJADOR.SueldoDiario > (SMG_Diario * 2) Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = SMG_Diario * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 49Y. A captured value is used as a plain amount, with no salary multiplier.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'aqui se agrega la validacion para tener la misma salida del concepto
        Try
            With mCONCEPTOS("49Y")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the Saldo of balance 64 becomes the Total. When that
                    ' balance is absent, Total keeps its earlier value.
                    If mSALDOS("64") IsNot Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Changes concept 49Z only when it is captured, taking the first nonzero of Cap1, Cap2 and
    ''' Cap3 as the amount. Otherwise its Total is left untouched.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'aqui se agrega la validacion para tener la misma salida del concepto
        Try
            With mCONCEPTOS("49Z")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax for the settlement. It builds a taxable base from PGR1 plus the monthly
    ''' accumulated PGR1, applies a bracket table, and subtracts the tax and credit already
    ''' accumulated. Any positive remainder goes to 51, and a negative IMP1 goes to 800. Captured
    ''' values for IMP1, CRED, 51 and 51A override the computed ones.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch can include the worker's Clave in its message.
        Dim Trabajador As CLS_TRABAJADORc = Nothing
        Try

            Trabajador = mTRABAJADOR
            Dim Ingresos As Double
            Dim xLimiteInferior As Double
            Dim xCuotaFija As Double
            Dim xPorExcedente As Double
            Dim xExcedente As Double
            Dim xImpuesto As Double
            Dim xCredito As Double

            With mCONCEPTOS

                ' Inicializamos variables.
                .Item("IMP1").Total = 0
                .Item("CRED").Total = 0
                .Item("SUBS").Total = 0
                .Item("SUBN").Total = 0

                ' Base Gravada Emp
                Ingresos = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual

                ' A PGR1 capture replaces both the total and the base, so the accumulated monthly
                ' amount is no longer included in Ingresos.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Ingresos = .Item("PGR1").Cap1
                End If

                ' CON BASE GRAVADA CALCULAMOS:
                ' ISPT
                '       CREDITO

                Dim xTblImp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingresos)
                Dim xTblImp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingresos)
                Dim xTblImp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingresos)

                ' Tax is CuotaFija + (Ingresos - LimiteInferior) * Excedente / 100. Example:
                ' Ingresos 10000, LimiteInferior 8000, Excedente 20 and CuotaFija 500 give 400 +
                ' 500 = 900.
                xLimiteInferior = xTblImp113.LimiteInferior
                xCuotaFija = xTblImp113.CuotaFija
                xPorExcedente = xTblImp113.Excedente / 100
                xExcedente = (Ingresos - xLimiteInferior) * xPorExcedente
                xImpuesto = (xExcedente + xCuotaFija)
                ' Only the part not already accumulated this month is charged. With 900 computed
                ' and 600 accumulated, IMP1 is 300. The result can be negative.
                .Item("IMP1").Total = xImpuesto - mANUALES("IMP1").AcumuladoMensual

                If .Item("IMP1").Capturado = True Then
                    .Item("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                End If

                'en finiquitos ya no se toma en cuenta la desgravacion a diferencia de la nomina
                xCredito = xTblImp115.CuotaFija * 1 - mANUALES("CRED").AcumuladoMensual
                .Item("CRED").Total = xCredito
                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                End If

                Dim FINAL As Double
                ' Example: IMP1 300 and CRED 100 give 200 in 51. IMP1 100 and CRED 300 give 0, and
                ' the difference is not carried anywhere.
                FINAL = .Item("IMP1").Total - .Item("CRED").Total
                If FINAL > 0 Then
                    .Item("51").Total = FINAL
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                ' A negative IMP1 means more was accumulated than is now due. Its absolute value
                ' is written to 800, which is set only on this path.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = (.Item("IMP1").Total) * -1
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If
                ' Each override depends on its own Capturado and takes its own Cap1.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                End If
                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_FIN_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wraps the inherited EXENTOS_INDEMNIZACION_G_ in its own handler. The driver calls it after
    ''' concepts 32, 32A, 32B and 33 have been filled.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement calculation for one worker, in order: day counts, then
    ''' perceptions, aggregation of perceptions with their exempt and taxable parts, balances and
    ''' deductions, tax, the remaining deductions, provisions, final totals, payment split and
    ''' rounding. Moving a call can change results, because each step reads totals written by
    ''' earlier ones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
    ByVal LiqPrestamos As Boolean)

        Try

            ' The day-count routines run first so the perception routines after them can use their
            ' results.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Must run before d_51_ISPT_FIN_, because it adds the taxable overtime to PGR1 and
            ' sets EX10, EX17 and EX18.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 32, 32A, 32B and 33 are filled before c_EXENTOS_INDEMNIZACION_, which works
            ' on them.
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LA LINEA ANTERIOR DEBE IR ANTES DEL SIGUIENTE MODULO PARA QUE NO JALE PERCEPCIONES DE VALES DE DESPENSA, AUSENTISMO, PRESTAMOS Y INFONAVIT
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'se saco de c_PERC_PERCEPCIONES_
            ' This runs ahead of the tax step, so d_51_ISPT_FIN_ reads PGR1 after
            ' c_PGR1_PERCEPCION_GRAVADA_ has run.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Passes the LiqPrestamos choice through together with the fixed mode value "F".
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The savings-box liquidation runs after balances are applied and before tax, since
            ' p_49Y reads balance 64 from mSALDOS.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' The tax is computed here. The two d_51x routines and d_51C that follow all run after
            ' it, so they see the 51, IMP1 and CRED values it wrote.
            d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions are aggregated a second time, after every deduction routine has run, and
            ' before deductions are totalled and the payment amounts are produced.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Rounding comes after the electronic and cash payment totals.
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Any exception that a step does not handle itself lands here and skips every step
            ' after it.
            MessageBox.Show("CLS_GARDARIO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub
End Class
