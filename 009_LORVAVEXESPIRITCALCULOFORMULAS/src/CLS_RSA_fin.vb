' Computes a termination settlement for one worker by filling Total, Exento, Gravado and Cap1 on
' entries of a shared concept collection keyed by string codes. ProcesarCalculoFiniquito drives
' the run in a fixed order: day counts first, then percepciones, then percepción totals and the
' taxable base, then tax by the configured method, then deductions, provisions and final totals.
' Later steps read what earlier ones wrote, such as PGR1, 42, 45 and 20A's Cap1. Most concept
' methods take a captured value when Capturado is set (Cap1, sometimes times the daily wage, then
' Cap2, then Cap3); otherwise they derive an amount from the worker, the period, annual
' accumulations, balances or the settlement record. Each method catches its own exceptions and
' shows a message box, so a failing step leaves its concepts as they were and the run goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Public Class CLS_RSA_fin
    Inherits CLS_RSA
    Private OPERACION As String

    Sub New()
    End Sub

#Region "FINIQUITOS"
    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts,
    ''' adding the taxable part to PGR1. The exempt parts of 10, 17 and 18 share one cap,
    ''' mEXCEDENTE: 17 may only use what EX10 left, and 18 only what EX10 and EX17 left. The four
    ''' blocks must therefore stay in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Reset so that a recalculation starts from zero. If concept 10 or 11 is not
                ' captured, or its captured fields match no branch below, its Total ends at zero.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Multiplier for the exempt cap, taken from concept 10's Cap1 and reused for 17
                ' and 18. Below 9 it gives 1, and 9 or more gives 2. Example: a reference daily
                ' amount of 100 gives a cap of 100*5*1 = 500 for Cap1 = 6, or 1000 for Cap1 = 10.
                Dim mNUMx As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                'CALCULO DE LA HORA EXTRA DOBLE

                If .Item("10").Capturado = True Then
                    ' Cap1 alone is a count of hours, each paid at daily wage / 8, doubled.
                    ' Example: SueldoDiario 400 and Cap1 4 give 400/8*2*4 = 400. If Cap1 and Cap2
                    ' are both set, or both zero, Total stays at the zero from the reset.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    ' Cap2 alone is taken as a ready amount.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The reference daily amount is UMA_Diario when the concept is flagged
                    ' Exento_UMA, and SalarioMinimoDf otherwise. Both come from global parameters.
                    Dim mCTADIARIA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mEXCEDENTE As Double = mCTADIARIA * 5 * mNUMx

                    ' Three cases. At or below the reference amount, the whole total is exempt and
                    ' nothing goes to PGR1. Otherwise half is exempt if that half fits under the
                    ' cap; if it doesn't, the exempt part is the cap. Example with cap 500: Total
                    ' 800 gives half 400, so exempt 400 and PGR1 +400. Total 1400 gives half 700 >
                    ' 500, so exempt 500 and PGR1 +900.
                    If mTRABAJADOR.SueldoDiario <= mCTADIARIA Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= mEXCEDENTE Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = mEXCEDENTE
                        .Item("PGR1").Total += .Item("10").Total - mEXCEDENTE
                        .Item("10").Exento = mEXCEDENTE
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                'CALCULO DE LA HORA EXTRA TRIPLE

                If .Item("11").Capturado = True Then
                    ' Triple overtime is daily wage / 8 * 3 per hour of Cap1 and is wholly
                    ' taxable. Example: SueldoDiario 400 and 2 hours give 300, all added to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'CALCULO DE HORAS EXTRAS DOBLES DE DESCANSO TRABAJADO
                'Horas_Extras_Dobles_Sobre_Descanso

                If .Item("17").Capturado Then
                    ' Here Cap1 is multiplied by twice the full daily wage, with no division by 8.
                    ' Example: SueldoDiario 400 and Cap1 1 give 800. Cap2 alone is a ready amount.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim mCTADIARIA As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim mEXCEDENTE As Double = mCTADIARIA * 5 * mNUMx

                    If mTRABAJADOR.SueldoDiario <= mCTADIARIA Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' The exempt half must fit in what remains of the cap after EX10. Example: cap
                    ' 500, EX10 400 and Total 300 give 150 + 400 = 550 > 500. EX17 is then 500 -
                    ' 400 = 100, and 300 - 100 = 200 goes to PGR1.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= mEXCEDENTE Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = mEXCEDENTE - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = mEXCEDENTE - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                'Horas_Extras_Triples_Sobre_Descanso
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Same capture rules as concept 17: Cap1 times twice the daily wage, or
                        ' Cap2 alone as a ready amount.
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim mCTADIARIA As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim mEXCEDENTE As Double = mCTADIARIA * 5 * mNUMx

                    If mTRABAJADOR.SueldoDiario <= mCTADIARIA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The remaining cap here is what EX10 and EX17 have not used. Concept 17's
                        ' block must have run first for EX17 to hold this run's value.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mEXCEDENTE Then 'para controlar lo exento
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mEXCEDENTE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mEXCEDENTE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' When 10 and 17 used up the cap, the remainder is zero or negative. EX18
                        ' is then set to 0.01, while 18's Exento keeps the computed value.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown and swallowed; the settlement run goes on with whatever totals
            ' were set before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes pending plus proportional vacation pay into 20A, all of it taxable and added to
    ''' PGR1. It also hands the resulting day count to concept 21 so the vacation premium step that
    ''' follows uses the same days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim diproporcional As Integer
                Dim fechaUVacaciones As Date
                Dim mDiasAcumuladosProp As Double
                Dim mDiasVacac_N As Double
                Dim mImporteVacac_N As Double

                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        ' Captured: Cap1 is a number of days paid at the daily wage, Cap2 is a
                        ' ready amount, and zero when neither is set.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Uncaptured: the day balance comes from GetSaldoDiasVacaciones for the
                    ' trimmed worker key. Days accrued since the last anniversary are added to it
                    ' at PrestacionVacaciones / 365 per day.
                    Dim mDiasVacaPendientes As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                    fechaUVacaciones = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    ' If the termination date falls before the anniversary from
                    ' fnUltimoAniversario, the start moves back one year. The accrual period then
                    ' always starts at an anniversary on or before FechaBaja.
                    If mTRABAJADOR.FechaBaja < fechaUVacaciones Then fechaUVacaciones = DateAdd(DateInterval.Year, -1, fechaUVacaciones)
                    ' The +1 counts both the anniversary and the termination day. Example:
                    ' anniversary 1 March and FechaBaja 30 March give 29 + 1 = 30 days.
                    diproporcional = DateDiff(DateInterval.Day, fechaUVacaciones, mTRABAJADOR.FechaBaja) + 1
                    mDiasAcumuladosProp = mTRABAJADOR.PrestacionVacaciones / 365
                    mDiasVacac_N = mDiasVacaPendientes
                    ' Example: PrestacionVacaciones 12 and 30 days give 12/365*30 ≈ 0.986 days.
                    ' With 3 pending days that is ≈ 3.986 days, and at SueldoDiario 400 ≈ 1594.5.
                    mDiasVacac_N += (mDiasAcumuladosProp * diproporcional)
                    mImporteVacac_N = mDiasVacac_N * mTRABAJADOR.SueldoDiario

                    Dim mDiasVACTotal As Double = .Item("20A").Total
                    Dim mPrima_VAC_Sueldo As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                    ' Cap1 keeps the computed days so the block below can pass them to concept 21.
                    .Item("20A").Cap1 = mDiasVacac_N
                    .Item("20A").Total = mImporteVacac_N

                    .Item("PGR1").Total += mImporteVacac_N
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                'modf20140422
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    ' Only when 21 has neither days nor a capture flag: 20A's days are copied and
                    ' 21 is marked captured. p_21_PRIMA_VACACIONAL_FIN_ then takes its captured
                    ' branch with these days, so 20A must be computed before 21.
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional vacation premium routine. Because
    ''' p_20A_VacacionesProporcion may have flagged 21 as captured, the captured branch is the one
    ''' taken whenever 21 had no days of its own before that step.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mCONCEPTOS
                    If .Item("21").Capturado Then '20140211
                        ' Cap2 is set to 25 on every captured run, replacing any entered Cap2,
                        ' before the captured routine reads it.
                        .Item("21").Cap2 = 25
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus from 1 January of the termination year, or from the
    ''' hire date if later, up to FechaBaja, less counted absences. The result is split into an
    ''' exempt part up to 30 minimum daily wages, minus what was already exempted this year, and a
    ''' taxable excess added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("30")
                Dim diproporcional As Integer
                Dim fechainicial As Date
                Dim DiasAcumulados As Double
                Dim CantidadxAguinaldo As Double
                Dim ausentismo As Integer
                Dim mdtSource As DataTable
                Dim mfiltro As String
                Dim mcont_rows As Integer

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' Day and month are both 01, so the string parses to 1 January whichever date
                    ' order the current culture uses.
                    fechainicial = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)
                    If mTRABAJADOR.FechaIngreso >= fechainicial Then
                        fechainicial = mTRABAJADOR.FechaIngreso
                    End If
                    '----------17/05/2013----
                    'Buscar si existieron ausentismos de faltas y suspension
                    mdtSource = mTRABAJADOR.GetAusentismos()
                    ' If GetAusentismos returns Nothing, mcont_rows stays 0 and no days are
                    ' deducted. Only rows of types F, P, X and S inside the range are counted.
                    If Not mdtSource Is Nothing Then
                        ' DataTable.Select reads #...# date literals as month/day/year whatever
                        ' the culture, hence the MM/dd/yyyy format.
                        mfiltro = "(fecha_ausentismo>=#" & Format(fechainicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mcont_rows = mdtSource.Select(mfiltro).Length
                    End If

                    ' DateDiff leaves out the end day; the +1 below adds it back, and a FechaBaja
                    ' before the start gives 0 days. Example: 1 Jan to 31 Mar of a non-leap year
                    ' is 89; less 2 absences is 87, and +1 gives 88.
                    diproporcional = DateDiff(DateInterval.Day, CDate(fechainicial), mTRABAJADOR.FechaBaja)
                    diproporcional = diproporcional - mcont_rows
                    If mTRABAJADOR.FechaBaja >= fechainicial Then
                        diproporcional = diproporcional + 1 'Ajuste dic. 2011
                    Else
                        diproporcional = 0
                    End If

                    DiasAcumulados = mTRABAJADOR.PrestacionAguinaldo / 365
                    ausentismo = diproporcional 'Dato Temporal para Aguinaldo Proporcional
                    ' Example: PrestacionAguinaldo 15, 88 days and SueldoDiario 400 give 15/365*88
                    ' ≈ 3.616 days, stored in Cap1, and ≈ 1446.6 in Total.
                    CantidadxAguinaldo = DiasAcumulados * ausentismo * mTRABAJADOR.SueldoDiario

                    .Cap1 = DiasAcumulados * ausentismo
                    .Total = CantidadxAguinaldo
                End If
                'Exento de aguinaldo
                Dim mMaximo As Double

                ' Cap = minimum daily wage * 30, less the EX30 already accumulated this year,
                ' never below 0. Example: minimum wage 100 and 1000 already exempt give 2000. A
                ' Total of 2500 then gives EX30 2000 and PGR2 +500; a Total of 1500 is fully
                ' exempt.
                mMaximo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mMaximo = mMaximo - mANUALES.Item("EX30").AcumuladoAnual
                mMaximo = IIf(mMaximo < 0, 0, mMaximo)

                If .Total > mMaximo Then
                    mCONCEPTOS.Item("EX30").Total = mMaximo
                    mCONCEPTOS.Item("PGR2").Total += .Total - mCONCEPTOS.Item("EX30").Total
                    .Exento = mMaximo
                    .Gravado = .Total - .Exento
                Else
                    mCONCEPTOS.Item("EX30").Total = .Total
                    ' In this branch EX30 equals Total, so nothing is actually added to PGR2.
                    mCONCEPTOS.Item("PGR2").Total += .Total - mCONCEPTOS.Item("EX30").Total
                    .Exento = .Total
                    .Gravado = .Total - .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the indemnization concept 32. Captured: Cap1 days at the daily wage, else Cap2, else
    ''' Cap3. Uncaptured, it reads the settlement record in priority order: AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias, then AntiguedadDias. If all four are zero, Cap1 and
    ''' Total keep their previous values. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is worked back as days from the amount. With a zero daily wage the
                        ' Double division gives an infinite day count, not an exception.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months give Cap1 90, and at
                            ' SueldoDiario 400 a Total of 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30 'modf20140411
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        Else
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Cap1 = mFINIQUITO.IndeminizacionDias
                                .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            Else
                                If mFINIQUITO.AntiguedadDias <> 0 Then
                                    .Cap1 = mFINIQUITO.AntiguedadDias
                                    .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium 33 on a daily base capped at twice the minimum daily wage
    ''' from GetSalarioMinimo_. Uncaptured: base * PrimaAntiguedad * worker Antiguedad, with Cap1
    ''' holding PrimaAntiguedad. Example: minimum 100 and wage 300 &gt; 200 give base 200, so
    ''' 200*12*5 = 12000 for PrimaAntiguedad 12 and Antiguedad 5. A wage of 150 gives 150*12*5 =
    ''' 9000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            With mCONCEPTOS.Item("33")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The same cap on the daily base applies to captured days in Cap1; Cap2 is
                        ' a ready amount.
                        If mTRABAJADOR.SueldoDiario > mSalarioMinimo * 2 Then
                            .Total = .Cap1 * (mSalarioMinimo * 2)
                        Else
                            .Total = .Cap1 * (mTRABAJADOR.SueldoDiario)
                        End If
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    'PRIMA DE ANTIGUEDAD
                    If mTRABAJADOR.SueldoDiario > mSalarioMinimo * 2 Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills savings-fund liquidation 44 as wholly exempt and assigns EX44. Uncaptured: balance 54
    ''' plus this run's concept 42 Total. If balance 54 is missing, 42 is added to whatever Total
    ''' held before.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    ' EX44 is assigned here, not added to. p_44A_LiquidacionFondoAhorroEmpresa
                    ' then adds its own part, so 44 must run before 44A or 44A's share would be
                    ' overwritten.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    'modf20150116
                    .Total += mCONCEPTOS.Item("42").Total 'Empresa
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 44 using balance 54A, also adding this run's concept 42 Total. Its exempt
    ''' amount is added onto the EX44 that 44 set.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    'modf20150116
                    .Total += mCONCEPTOS.Item("42").Total 'Empresa
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food voucher concept 45 only when GetTrabajadorVigenteMesAnterior reports nonzero
    ''' days for the previous month; otherwise nothing here is touched. The amount is the daily wage
    ''' * those days * a factor, or captured Cap1. It is capped at 30 minimum daily wages and
    ''' rounded to a whole number. The exempt part is recorded under EX49, added into EXEN and
    ''' written as concept 49's Exento.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim DiasVigentesAnt As Double

                Dim mTOPE As Double
                Dim mVALV As Double
                Dim cant_val As Double

                Dim mINTg As Integer
                Dim mIMPVg As Double

                DiasVigentesAnt = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                If DiasVigentesAnt <> 0 Then
                    ' CInt rounds half to even, so 10.5 days become 10.
                    mINTg = CInt(DiasVigentesAnt)
                    mIMPVg = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                    mIMPVg = Math.Round(mIMPVg, 0)

                    cant_val = 0

                    .Item("45").Total = 0
                    If .Item("45").Capturado Then
                        cant_val = .Item("45").Cap1
                    Else
                        ' A worker type starting with "S" uses ValesDespensaSp; any other type
                        ' uses ValesDespensaCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then 'Trabajdor con sindicato
                            mVALV = gPARAMS02.ValesDespensaSp
                            cant_val = mTRABAJADOR.SueldoDiario * mINTg * mVALV
                        Else 'Sin sindicato sin sindicato
                            mVALV = gPARAMS02.ValesDespensaCp
                            cant_val = mTRABAJADOR.SueldoDiario * mINTg * mVALV
                        End If
                    End If
                    ' Example: wage 400, 30 days and factor 0.1 give 1200; the cap at minimum 100
                    ' is 3000, so 1200 stays.
                    If cant_val > mIMPVg Then
                        cant_val = mIMPVg
                    End If
                    ' Rounds with exactly .5 going down: 1200.5 becomes 1200 and 1200.6 becomes
                    ' 1201. Because the cap is a whole number, rounding up never takes the value
                    ' past it.
                    If cant_val - Decimal.Truncate(cant_val) > 0.5 Then
                        cant_val = Decimal.Truncate(cant_val) + 1
                    Else
                        cant_val = Decimal.Truncate(cant_val)
                    End If
                    .Item("45").Total = cant_val

                    Dim mEXENTO_USO As Double
                    ' After the cap and rounding above, Total never exceeds mIMPVg, so the exempt
                    ' part equals Total and PGR1 receives zero.
                    mEXENTO_USO = IIf(.Item("45").Total <= mIMPVg, .Item("45").Total, mIMPVg)
                    mCONCEPTOS.Item("EX49").Total = mEXENTO_USO
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                    mCONCEPTOS.Item("PGR1").Total += .Item("45").Total - mCONCEPTOS.Item("EX49").Total
                    mCONCEPTOS.Item("49").Exento = mEXENTO_USO
                    mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Fills savings-box liquidation 49Y from a capture or, if not captured, from balance 64. If
    ''' that balance is missing, Total is left as it was. No exempt or taxable split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 49Z only from captured Cap1, Cap2 or Cap3; when not captured, Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Computes this period's income tax share with a monthly projection. The month's taxable base
    ''' is this period's PGR1 repeated for each remaining period, plus PGR1 already accumulated this
    ''' month. Tax and the credit are taken from tables 113 and 115, less what was already recorded
    ''' this month. The net is then divided evenly over the remaining periods. Example: 2 periods
    ''' left, PGR1 1000 and 2000 accumulated give G_MES 4000.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            Try
                Dim mLijn As Double
                Dim mCoutFijo As Double
                Dim mSubcE As Double
                Dim mImE As Double
                Dim mImeS As Double
                Dim mRESTA As Double
                Dim mCRED As Double
                Dim mEXCE As Double
                Dim mSUBS As Double
                Dim mSENT_PERIODO As Double

                With mPERIODO
                    Dim MESiMPREV As Integer
                    'Se calula el periodo de impuestos normal con Sueldos ISPT_
                    'Asi como se hace con los finiquitos normales
                    MESiMPREV = (.SecuenciasMes - .SecuenciaActual) + 1
                    ' Remaining periods in the month, counting the current one, never below 1.
                    ' Example: SecuenciasMes 4 and SecuenciaActual 3 give 2.
                    If MESiMPREV <= 0 Then MESiMPREV = 1

                    'Ya se cuentan con lo conceptos futuros para realilzar la proyeccion
                    'Una vez calculadas las incidencias futuras es necesario
                    'calcular el gravado del MES completo SAL_ISPTMES_

                    With mCONCEPTOS
                        Dim G_MES As Double
                        'modf20141120
                        If .Item("PGR1").Capturado Then
                            ' A captured PGR1 replaces the monthly base outright, with no
                            ' multiplication and no accumulated amount added.
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            G_MES = .Item("PGR1").Total
                        Else
                            G_MES = .Item("PGR1").Total * MESiMPREV + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        Dim mTarifa1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(G_MES)
                        Dim mTarifa2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(G_MES)
                        Dim mTarifa3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(G_MES)

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            mLijn = mTarifa1.LimiteInferior
                            mCoutFijo = mTarifa1.CuotaFija
                            mEXCE = mTarifa1.Excedente / 100
                            ' Tax = (base - LimiteInferior) * Excedente% + CuotaFija. Example:
                            ' limit 3000, rate 10 and fee 100 on 4000 give 200; less 50 already
                            ' recorded this month leaves 150.
                            mImE = ((G_MES - mLijn) * mEXCE) + mCoutFijo
                            .Item("IMP1").Total = mImE - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            ' The credit is the table's fixed fee, less the credit already
                            ' recorded this month. Example: fee 20 and 10 recorded give 10.
                            mSubcE = mTarifa3.CuotaFija
                            .Item("CRED").Total = mSubcE - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Monthly net split over remaining periods. Example: (150 - 10) / 2 = 70
                        ' goes to 51; IMP1 becomes 75 and CRED 5.
                        mRESTA = ((.Item("IMP1").Total - .Item("CRED").Total) / MESiMPREV)

                        .Item("IMP1").Total = (.Item("IMP1").Total) / MESiMPREV
                        .Item("CRED").Total = (.Item("CRED").Total) / MESiMPREV

                        If mRESTA > 0 Then
                            .Item("51").Total = mRESTA
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = mRESTA
                        End If
                        ' A negative result would sit in 51A. This resets both to zero, so a
                        ' credit larger than the tax yields no withholding and no refund here.
                        If .Item("51A").Total <> 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                        ' Captured 51 overrides the projection with the first nonzero of Cap1,
                        ' Cap2, Cap3 and clears 51A. If all three are zero, the projected 51
                        ' stays.
                        If .Item("51").Capturado Then
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            Else
                                If .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                Else
                                    If .Item("51").Cap3 <> 0 Then
                                        .Item("51").Total = .Item("51").Cap3
                                    End If
                                End If
                            End If
                            .Item("51A").Total = 0
                        End If

                        ' Captured 51A is checked last, so when both are captured 51A wins and 51
                        ' is cleared.
                        If .Item("51A").Capturado Then
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            Else
                                If .Item("51A").Cap2 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                Else
                                    If .Item("51A").Cap3 <> 0 Then
                                        .Item("51A").Total = .Item("51A").Cap3
                                    End If
                                End If
                            End If
                            .Item("51").Total = 0
                        End If
                    End With 'conceptos

                End With
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets voucher deduction 53 equal to the vouchers paid in 45, so it must run after
    ''' p_45_ValesDespensa_FIN. A captured nonzero Cap1 overrides both 53 and 45's Total. If 53 is
    ''' captured with Cap1 zero, both are left as they stand.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1 '16062011 '20120807 Revision
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured: balance 54, plus balance 54A or 0 if absent, plus twice this run's 42 Total,
    ''' less 54B already accumulated this year. Example: 5000 + 5000 + 2*200 - 1000 = 9400. If
    ''' balance 54 is missing, Total is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mMonto As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - mMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked: a captured or nonzero Cap1 wins. Otherwise DiasTrabajados less vacation days in
    ''' DVAC, except when PagoConfianza is on, the type is not "SA", the period ends the month, it
    ''' has 15 or more days and the worker has over 15: then 15 - DVAC. Example: 16 worked, DVAC 2,
    ''' 15-day period gives 13. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If

                        End If
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    With mPERIODO
                        ' The With block makes .FechaCorteInicial and .FechaCorteFinal below refer
                        ' to the period's own dates, which the absence filter uses.
                        Dim mDia As Integer = .FechaCorteFinal.Month.ToString - 1
                        Dim mAño As Integer = .FechaCorteFinal.Year.ToString
                        If mDia <= 0 Then mDia = 12 : mAño = mAño - 1

                        Dim FechaCorteFinal As Date = "23" & "/" & mDia & "/" & mAño
                        FechaCorteFinal = "22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                        Dim mdtSource As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim mfiltro As String
                        Dim mcont_rows As Integer
                        '--20081210
                        If Not mdtSource Is Nothing Then
                            ' Counts absence rows of the listed types between the period's cut
                            ' dates, inclusive, in month-first date literals. A Nothing table
                            ' leaves the count at 0.
                            mfiltro = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            mcont_rows = mdtSource.Select(mfiltro).Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = mcont_rows
                        ' DAUS is overwritten but DVIG is reduced on every call, so calling this
                        ' twice subtracts the absences twice. DVIG is then floored at 0.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the difference as REDO inside deductions, so
    ''' PERC - DEDU still equals TOTA. Math.Round rounds half to even, so 800.50 becomes 800.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim mREDOND As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mREDONDEO As Double = .Item("TOTA").Total - mREDOND
                ' Rounding to cents removes binary fraction noise from the difference. Example:
                ' PERC 1000.40 and DEDU 200 give TOTA 800, REDO 0.40 and DEDU 200.40; a net of
                ' 800.60 gives 801 and REDO -0.40.
                mREDONDEO = Math.Round(mREDONDEO, 2)

                .Item("REDO").Total = mREDONDEO

                .Item("TOTA").Total = mREDOND
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so that a failure shows a message instead of stopping the
    ''' run.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order, because many steps read concept totals written
    ''' by earlier ones. Each called step shows and swallows its own errors. Anything that escapes
    ''' is shown here and then rethrown to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            'ORDEN DE CALCULOS Y PROCEDIMIENTOS


            'Calcula las ausencias para dsitribuirlas
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Total absence days are computed after the individual absence-type counts.
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Las percepciones

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '1
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '2
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '3
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '4
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '5
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '6
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '7
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '8

            ' Overtime is where the settlement first adds to PGR1. Later percepciones keep
            ' accumulating into it, and the tax step reads it.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) '10,20,30   
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '12
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '13
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '14
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '15
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '16
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '17 '16A
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '19
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '20
            ' 20A must come before 21, because it copies its day count into 21 and marks 21
            ' captured.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS) '20A
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '21
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '22
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '23
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '24
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '27
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '29
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '30
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '31
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) '31
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '20170811
            ' Runs after 32 and 32B, so c_EXENTOS_INDEMNIZACION_ below sees all three concepts
            ' with their totals set.
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) '32

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '33
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '40
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '41
            ' Concept 42 must be computed before 44 and 44A, since both add its Total. 44 must
            ' precede 44A because 44 assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '42
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Vouchers are computed here so that d_53_VALES_DESPENSA_FIN can copy 45 into
            ' deduction 53 later.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '44

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '50

            '20080421 registro del sueldo gravado ajustadoo
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '59
            ' Percepciones, exempt and taxable totals are built before the deductions and tax so
            ' that the tax step reads a complete PGR1.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '60
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '60
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            '20080217 se sobre escribe el ISPT  seguro cayo por bono "18" continua ejecucion ISPT
            'Nom ISPT
            Select Case gPARAMS02.ISPTProyectaPeriodo
                ' Tax method comes from ISPTProyectaPeriodo. A value other than 1, 2 or 3 matches
                ' no case, and no income tax is calculated at this point.
                Case 1 'ISPTPERIODO
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'V4.2
                Case 2 'ISPTPROYECTA
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3 'ISPTSUBSIDIO METODO MENSUAL
                    ' Method 3 uses this class's monthly projection d_51_ISPT_ProyectaSUBSMen_FIN.
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Must follow p_45_ValesDespensa_FIN, because the voucher deduction copies 45's Total.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Totales

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Percepciones and deductions are totalled again after all deductions and provisions,
            ' before the cash, electronic payment and percentage steps.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '20080215 se sobre escribe el CHEQUE 59 por Nmina Electrnica
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '20
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw rethrows the same exception with its stack intact, after the message box has
            ' been shown.
            Throw
        End Try
    End Sub

End Class
