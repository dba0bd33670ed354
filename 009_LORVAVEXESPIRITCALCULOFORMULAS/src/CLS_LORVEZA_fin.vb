' Computes a worker's settlement payroll by filling entries of a concepts collection keyed by
' code. Day counts (DVIG, DAUS, DVAC, DPEND, DINC), earnings, exemptions and withholdings sit side
' by side in that collection, and later steps read totals that earlier steps wrote.
' ProcesarCalculoFiniquito sets the order: day counts first, then earnings, then tax,
' social-security and other deductions, and last the PERC and DEDU totals and the net FINI.
' Earnings add their taxable share into running totals such as PGR1, PGR2 and EXEN with +=, so
' running one of them twice adds its share twice. Annual and monthly accumulations come from
' mANUALES, and reference amounts come from gPARAMS02 and GetSalarioMinimo_.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.IMPUESTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement variant of CLS_LORVEZA. Each method reads and writes concepts in the collection by
''' their code. A concept marked Capturado takes its captured values instead of being computed,
''' normally Cap1 first, then Cap2, then Cap3. Errors are caught inside each method and only shown
''' in a message box. The method then returns Nothing, and any totals it already wrote stay as they
''' are.
''' </summary>
Public Class CLS_LORVEZA_fin
    Inherits CLS_LORVEZA

    ''' <summary>
    ''' Computes salary concept "01" from the day count in DVIG, so c_DVIG_DIAS_TRABAJADOR_ must
    ''' have run first. A captured Cap1 also overwrites DVIG.Total, so every later method that reads
    ''' DVIG (vouchers, tax, social security) sees the captured days instead of the computed ones.
    ''' The result is always fully taxable and is added whole to PGR1, except when the worker had
    ''' not started by the period end.
    ''' </summary>
    Public Function p_01_SUELDO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Either the registration date or the hire date falling after the period
                        ' end zeroes the salary. This branch returns early in effect: Exento,
                        ' Gravado and PGR1 are left exactly as they were, so a worker who had not
                        ' started contributes nothing to PGR1.
                        If mTRABAJADOR.FechaAlta > .FechaFinal Or mTRABAJADOR.FechaIngreso > .FechaFinal Then
                            '**** TRABAJADOR QUE NO ESTABA INGRESADO EN EL PERIODO. ****
                            mCONCEPTOS.Item("01").Total = 0
                        Else

                            '(1.-) TRABAJADOR SIN CAMBIO DE SUELDO.
                            If mCONCEPTOS.Item("01").Capturado Then
                                ' Cap1 is a day count: it replaces DVIG and is paid at the current
                                ' SueldoDiario. For example, Cap1 = 10 with SueldoDiario = 300
                                ' sets DVIG to 10 and Total to 3000. Cap2 is a ready amount and is
                                ' used only when Cap1 is zero. When both are zero the salary is 0.
                                If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("01").Cap1
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                                Else
                                    mCONCEPTOS.Item("01").Total = 0
                                End If
                            Else
                                ' Cap1 receives the DVIG days for display. When a salary movement
                                ' falls inside the period, the branch below replaces Cap1.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                ' A salary movement between the period start and the termination
                                ' date splits the days in two. DiasMovimiento days are paid at the
                                ' current SueldoDiario and the remaining DVIG days at
                                ' SalarioAnterior. For example, DVIG 15, DiasMovimiento 5,
                                ' SueldoDiario 400 and SalarioAnterior 350 give 5*400 + 10*350 =
                                ' 5500, with Cap1 = 5, Cap2 = 400 and Cap3 = 10. DiasMovimiento is
                                ' read after this call.
                                If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, mTRABAJADOR.FechaBaja) = True Then 'no_sueldo
                                    ''*********** MODIFICACION SEGUN SALARIO ANTERIOR **********************************************************
                                    Dim salarioDiarioFinal = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                    Dim salarioDiarioAnterior = (mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento))
                                    mCONCEPTOS.Item("01").Cap1 = mTRABAJADOR.DiasMovimiento
                                    mCONCEPTOS.Item("01").Cap2 = mTRABAJADOR.SueldoDiario
                                    mCONCEPTOS.Item("01").Cap3 = mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento
                                    mCONCEPTOS.Item("01").Total = salarioDiarioFinal + salarioDiarioAnterior

                                Else
                                    ' With no movement in the window, every DVIG day is paid at
                                    ' the current rate: 15 days at 400 give 6000.
                                    mCONCEPTOS.Item("01").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DVIG").Total)
                                End If

                            End If
                            ' Salary never carries an exempt part, so Gravado equals Total. The
                            ' whole amount goes into PGR1, whether it was captured or computed,
                            ' and d_51_ISPT_ later uses PGR1 as its tax base.
                            mCONCEPTOS.Item("01").Exento = 0
                            mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the overtime concepts 10, 11, 17 and 18, but only for those marked Capturado, and
    ''' splits each into exempt and taxable parts. All four exemptions share a single ceiling. EX10
    ''' holds the part already used by concept 10, concept 17 subtracts EX10, and concept 18
    ''' subtracts EX10 plus EX17. Because of this, the order 10, 17, 18 inside the method matters.
    ''' Only the taxable share of each concept is added to PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Cálculo de las horas extras.
            Dim Rs As CLS_TRABAJADOR
            With mCONCEPTOS
                Rs = mTRABAJADOR
                ' Concepts 10, 11 and EX10 start at zero on every run. EX17 and EX18 are written
                ' only when their concepts are captured and are not reset here.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0 'Exención de las 9 primeras horas
                Dim DobleSencillo As Integer
                ' The multiplier on the exemption ceiling depends only on concept 10's hours in
                ' Cap1: 1 below 9 hours and 2 from 9 hours up. Cap1 = 6 gives 1 and Cap1 = 12
                ' gives 2. The same multiplier also applies to concepts 17 and 18.
                DobleSencillo = IIf(.Item("10").Cap1 < 9, 1, 2)

                'Primeras 9 horas
                If .Item("10").Capturado Then
                    ' Hours in Cap1 with no amount in Cap2 are paid at SueldoDiario/8 times 2 per
                    ' hour. SueldoDiario 400 and 4 hours give 50*2*4 = 400. Cap2 alone is taken as
                    ' the amount. When both are nonzero, neither assignment runs and Total stays
                    ' at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((Rs.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exento_UMA picks the reference daily amount, either UMA_Diario or
                    ' SalarioMinimoDf. The ceiling is that reference times 5 times the multiplier:
                    ' a reference of 100 with multiplier 1 gives 500, and with multiplier 2 gives
                    ' 1000.
                    Dim SalarioMinimo As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteExenToalMasNueve As Double = SalarioMinimo * 5 * DobleSencillo

                    ' A worker whose SueldoDiario is at or below the reference gets the whole
                    ' amount exempt. Gravado is 0 and nothing is added to PGR1.
                    If Rs.SueldoDiario <= SalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Otherwise half the amount is exempt, up to the ceiling. With Total 400
                        ' and ceiling 500, half is 200, which fits: EX10 = 200 and PGR1 receives
                        ' 200. With Total 1400, half is 700, which exceeds 500, so Exento becomes
                        ' 500 and PGR1 receives 900.
                        If (.Item("10").Total / 2) <= LimiteExenToalMasNueve Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = LimiteExenToalMasNueve
                            .Item("PGR1").Total += (.Item("10").Total - LimiteExenToalMasNueve)
                            .Item("10").Exento = LimiteExenToalMasNueve
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Concept 11 pays SueldoDiario/8 times 3 for each hour in Cap1 and is fully
                ' taxable. SueldoDiario 400 and 2 hours give 300, all of it added to PGR1. Cap2 is
                ' not read here.
                If .Item("11").Capturado Then
                    .Item("11").Total = ((Rs.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'Heras extras dobles
                If .Item("17").Capturado Then
                    ' Concept 17 pays twice the full SueldoDiario for each unit in Cap1, not an
                    ' hourly rate. SueldoDiario 400 with Cap1 = 1 gives 800. Cap2 alone is taken
                    ' as the amount, the same way as for concept 10.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (Rs.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim SalarioMinimo As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteExenToal As Double = SalarioMinimo * 5 * DobleSencillo

                    If Rs.SueldoDiario <= SalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of concept 17 is exempt only while that half plus EX10 still fits
                        ' under the ceiling. With ceiling 500, EX10 200 and Total 800, half is 400
                        ' and 400 + 200 = 600, which exceeds 500. EX17 then becomes 500 - 200 =
                        ' 300, Gravado becomes 500 and PGR1 receives 500.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= LimiteExenToal Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exemption left for 17 is whatever concept 10 has not used. If
                            ' EX10 already equals the ceiling, EX17 is 0 and all of 17 is taxable.
                            .Item("EX17").Total = LimiteExenToal - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = LimiteExenToal - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If


                End If
                'Hras extras dobles
                If .Item("18").Capturado Then
                    ' Concept 18 is priced exactly like concept 17: twice SueldoDiario per unit in
                    ' Cap1, or Cap2 as a ready amount.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (Rs.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim SalarioMinimo As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteExenToal As Double = SalarioMinimo * 5 * DobleSencillo

                    If Rs.SueldoDiario <= SalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The ceiling check for concept 18 subtracts what both EX10 and EX17 have
                        ' used. With ceiling 1000, EX10 300, EX17 400 and Total 800, half is 400
                        ' and 400 + 700 exceeds 1000, so EX18 = 1000 - 300 - 400 = 300.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= LimiteExenToal Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = LimiteExenToal - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = LimiteExenToal - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' A zero or negative EX18 is replaced with 0.01. Only the EX18 concept
                        ' changes; 18.Exento, 18.Gravado and PGR1 keep the values computed above.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If

                End If
            End With  '-----  Fin de cálculo de horas extras.
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay, concept 20A. When captured, Cap1 is days priced at
    ''' SueldoDiario, or Cap2 is a ready amount. Otherwise the days are prorated from the last hire
    ''' anniversary up to the termination date. The result is fully taxable and is added whole to
    ''' PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mRs As CLS_TRABAJADORc : mRs = mTRABAJADOR
        Dim mCTS As CLS_COLLECTION_CONCEPTOS : mCTS = mCONCEPTOS
        Try

            With mCONCEPTOS
                If mCTS.Item("20A").Capturado Then
                    If mCTS.Item("20A").Cap1 <> 0 Then
                        mCTS.Item("20A").Total = (mCTS.Item("20A").Cap1 * mRs.SueldoDiario)
                    ElseIf mCTS.Item("20A").Cap2 <> 0 Then
                        mCTS.Item("20A").Total = mCTS.Item("20A").Cap2
                    Else
                        mCTS.Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' fnUltimoAniversario measures from today's date, not from the termination
                    ' date. When the termination comes before that anniversary, the previous
                    ' year's anniversary is used instead, so the count always starts at an
                    ' anniversary on or before FechaBaja.
                    Dim UltimoAniversario As Date = fnUltimoAniversario(mRs.FechaIngreso)
                    If mRs.FechaBaja < UltimoAniversario Then UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario)
                    ' The +1 counts both ends, so a termination on the anniversary itself gives 1
                    ' day. For example, PrestacionVacaciones 12 and 73 days give 12/365*73 = 2.4
                    ' days, and at SueldoDiario 300 that pays 720.
                    Dim NumeroDias As Integer = DateDiff(DateInterval.Day, UltimoAniversario, mRs.FechaBaja) + 1
                    Dim DiasVacacionesPropor As Double = (mRs.PrestacionVacaciones / 365) * NumeroDias
                    Dim SalarioDiarioFinal As Double = DiasVacacionesPropor * mRs.SueldoDiario
                    Dim SalarioDiarioBase As Double = .Item("20A").Total
                    Dim SalarioDiarioPrima = mRs.PrestacionPrimaVacacional / 100

                    With mCTS.Item("20A")
                        ' Cap1 keeps the fractional day count, such as 2.4, so the concept shows
                        ' days the same way a captured Cap1 would.
                        .Cap1 = DiasVacacionesPropor
                        .Total = SalarioDiarioFinal
                    End With

                    ' The full amount goes to PGR1 because this concept's Exento is always 0.
                    mCTS.Item("PGR1").Total += SalarioDiarioFinal

                    mCTS.Item("20A").Exento = 0
                    mCTS.Item("20A").Gravado = mCTS.Item("20A").Total - mCTS.Item("20A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus, concept 30. A captured Cap1 is taken here as an amount, not as
    ''' days. The computed path prorates PrestacionAguinaldo over the days from January 1 of the
    ''' termination year, or from the hire date if that is later, up to FechaBaja, less certain
    ''' absences. Both paths then limit the exempt part to 30 times GetSalarioMinimo_, less what was
    ''' already exempted this year. The taxable rest goes to PGR2, not PGR1.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mRs As CLS_TRABAJADOR : With mTRABAJADOR
                mRs = mTRABAJADOR
                With mCONCEPTOS
                    If .Item("30").Capturado Then

                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1

                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    Else  '********* INICIO DE =========== CALCULO DE AGUINALDO PROPORCIONAL AL TIEMPO LABORADO. ====== 
                        ' The start year is the year of FechaBaja.
                        Dim FechaIngreso As DateTime = CDate(("01" & "/" & "01" & "/" & mTRABAJADOR.FechaBaja.Year.ToString))
                        ' Day and month are both "01", so the built string means January 1
                        ' whatever the date order of the culture. A hire date later than that
                        ' replaces it.
                        If mRs.FechaIngreso >= FechaIngreso Then FechaIngreso = mRs.FechaIngreso ' Fecha de ingreso.

                        ' Only absence rows of type F, P, X or S dated from the start date through
                        ' FechaBaja are counted. The dates are written MM/dd/yyyy between # signs,
                        ' which is the date-literal form DataTable.Select expects. When
                        ' GetAusentismos returns Nothing, the count stays 0.
                        Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos : Dim drAusentismos() As DataRow
                        Dim AusentismosCount As Integer = 0
                        If dtAusentismos IsNot Nothing Then
                            drAusentismos = dtAusentismos.Select("(fecha_ausentismo>=#" & Format(FechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))")
                            AusentismosCount = drAusentismos.Length
                        End If
                        ' DateDiff does not count the start day. The absences are subtracted first
                        ' and the +1 below adds the start day back. For example, a gap of 99 days
                        ' with 3 absences gives 96 + 1 = 97 days. A termination date before the
                        ' start date forces 0.
                        Dim DiasTrabajados As Integer = DateDiff(DateInterval.Day, FechaIngreso, mTRABAJADOR.FechaBaja)
                        DiasTrabajados -= AusentismosCount

                        If mTRABAJADOR.FechaBaja >= FechaIngreso Then
                            DiasTrabajados += 1
                        Else
                            DiasTrabajados = 0
                        End If

                        Dim AguinaldoxDia As Double = (mRs.PrestacionAguinaldo / 365)
                        ' Whole days are multiplied by PrestacionAguinaldo/365. With 15 bonus days
                        ' and 97 days worked, 15/365*97 is about 3.986 bonus days, and at
                        ' SueldoDiario 300 that pays about 1195.89. Cap1 keeps the fractional
                        ' bonus days.
                        Dim AguinaldoAjustado As Integer = DiasTrabajados
                        Dim SalarioDiarioFinal As Double = AguinaldoxDia * AguinaldoAjustado * mRs.SueldoDiario
                        .Item("30").Cap1 = AguinaldoxDia * AguinaldoAjustado
                        .Item("30").Total = SalarioDiarioFinal

                    End If
                    ' The exempt ceiling is 30 times GetSalarioMinimo_, minus the EX30 already
                    ' accumulated this year, and never goes below 0. A minimum of 200 gives 6000,
                    ' and 1000 already exempted leaves 5000.
                    Dim SalarioMinimoCercano As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                    SalarioMinimoCercano -= mANUALES.Item("EX30").AcumuladoAnual
                    SalarioMinimoCercano = IIf(SalarioMinimoCercano < 0, 0, SalarioMinimoCercano)

                    'Exenta el valor de un salario mínimo general del área geográfica del trabajador.

                    If mCONCEPTOS.Item("30").Total > SalarioMinimoCercano Then
                        ' An amount above the remaining ceiling is exempt only up to the ceiling.
                        ' With a ceiling of 5000 and Total 5500, EX30 becomes 5000 and PGR2
                        ' receives 500. At or below the ceiling, everything is exempt and PGR2
                        ' receives 0. This split applies to captured amounts as well.
                        mCONCEPTOS.Item("EX30").Total = SalarioMinimoCercano : mCONCEPTOS.Item("PGR2").Total += .Item("30").Total - mCONCEPTOS.Item("EX30").Total
                        mCONCEPTOS.Item("30").Exento = SalarioMinimoCercano
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    Else
                        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total : mCONCEPTOS.Item("PGR2").Total += .Item("30").Total - mCONCEPTOS.Item("EX30").Total
                        mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    End If


                End With
            End With    '---- FIN =========== CALCULAR EL AGUINALDO PROPORCIONAL AL TIEMPO LABORADO. ====================================

        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the retirement gratuity, concept 32. A captured Cap1 is days priced at SueldoDiario,
    ''' and Cap2 is a ready amount. Otherwise the first nonzero figure in the settlement record is
    ''' used: the amount, then months (30 days each), then days. No Exento, Gravado or PGR1 is
    ''' written here. The driver calls c_EXENTOS_INDEMNIZACION_ after this concept, 32A and 33.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32").Capturado Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    ' For a given amount, Cap1 turns it back into days. An amount of 9000 at
                    ' SueldoDiario 300 gives Cap1 = 30, while Total stays 9000.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Item("32").Cap1 = (mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario)
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' For months, each month is 30 days: 3 months give Cap1 = 90 and, at 300 a
                        ' day, Total = 27000.
                        .Item("32").Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Item("32").Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        ' When the amount, months and days are all zero, none of these branches
                        ' runs, and Cap1 and Total keep whatever they held before.
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32A with the same precedence as concept 32 (amount, then months of 30 days,
    ''' then days), but it reads the Antiguedad fields of the settlement record. No exempt or
    ''' taxable split and no PGR1 update happen here.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If

                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' CDbl only converts the quotient. For example, an amount of 4500 at
                        ' SueldoDiario 300 is stored as 15 days.
                        .Item("32A").Cap1 = CDbl(mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Item("32A").Cap1 = (mFINIQUITO.AntiguedadMeses * 30)
                        .Item("32A").Total = ((mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario)

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .Item("32A").Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium, concept 33, with the daily salary capped at twice
    ''' GetSalarioMinimo_. The computed path multiplies the capped salary by the PrimaAntiguedad
    ''' days from the settlement record and by the worker's Antiguedad. A captured Cap1 is
    ''' multiplied by the capped salary only, with no Antiguedad factor. As in concepts 32 and 32A,
    ''' no exempt split or PGR1 update happens here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim SalarioMinimo As Double : SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' With a minimum of 200 the cap is 400. SueldoDiario 500 is priced at 400,
                        ' while SueldoDiario 350 is priced at 350. Cap1 = 12 then gives 4800 or
                        ' 4200.
                        If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (SalarioMinimo * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' For example, a cap of 400, PrimaAntiguedad 12 and Antiguedad 5 give
                        ' 400*12*5 = 24000. Cap1 stores only the 12 days.
                        .Item("33").Total = ((SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the food vouchers, concept 45. When not captured, the monthly voucher amount from
    ''' gPARAMS02 (one value for worker types SA and SB, another for all other types) is prorated by
    ''' days over the days in the period's start month and capped at the full monthly amount. The
    ''' result is rounded to a whole number, split against an exempt ceiling of GetSalarioMinimo_
    ''' per day, and fed into EXEN and PGR1.
    ''' </summary>
    Public Overloads Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPRD = mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The day base adds this period's DVIG, DVAC and DPEND to the DVIG and DVAC
                    ' already accumulated this month. This needs the day-count methods to have run
                    ' before this one.
                    Dim DiasTrabajados As Double : DiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + .Item("DPEND").Total
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPRD)
                    Dim mLimiteExentoValeDespensa As Double : mLimiteExentoValeDespensa = SalarioMinimo * 15.2
                    mLimiteExentoValeDespensa = Math.Round(mLimiteExentoValeDespensa, 0)
                    Dim ValeDespensa As Double

                    ' When captured, only Cap1 is read, as an amount. With Cap1 at zero the
                    ' vouchers are 0, and Cap2 is ignored.
                    If mCONCEPTOS.Item("45").Capturado Then
                        If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                            ValeDespensa = mCONCEPTOS.Item("45").Cap1
                        Else
                            ValeDespensa = 0
                        End If
                    Else
                        '(3.-) Ultimo día de trabajo por baja.
                        If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPRD.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPRD.FechaFinal) Then
                            ' When the last movement, of type "A" or "R", falls inside the period,
                            ' the day base is replaced by the days from that movement to the
                            ' period end, counting both ends. A movement 10 days before FechaFinal
                            ' gives 11 days.
                            DiasTrabajados = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPRD.FechaFinal) + 1 'Proprcional al vale de despensa.
                        End If
                        Dim ValeDespensaTotal As Double
                        Dim DiasAño As Integer
                        ' Both branches divide by the number of days in the start month of the
                        ' period. With a monthly amount of 1000, a 30-day month and 12 days, the
                        ' vouchers are 400. With 40 days the result would be 1333.33, so the cap
                        ' brings it down to 1000.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            ValeDespensaTotal = gPARAMS02.ValesDespensaSc
                            DiasAño = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                            ValeDespensa = (ValeDespensaTotal / DiasAño) * DiasTrabajados
                            If ValeDespensa > ValeDespensaTotal Then ValeDespensa = ValeDespensaTotal
                        Else
                            ValeDespensaTotal = gPARAMS02.ValesDespensaCc
                            DiasAño = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                            ValeDespensa = (ValeDespensaTotal / DiasAño) * DiasTrabajados
                            If ValeDespensa > ValeDespensaTotal Then ValeDespensa = ValeDespensaTotal
                        End If
                    End If

                    ' The fraction is compared after Decimal.Truncate. A fraction above .5 rounds
                    ' up and exactly .5 rounds down, so 400.51 becomes 401 and 400.5 becomes 400.
                    If ValeDespensa - Decimal.Truncate(ValeDespensa) > 0.5 Then
                        'Mayor a .5 redondear a la alta.
                        ValeDespensa = Decimal.Truncate(ValeDespensa) + 1
                    Else
                        'Menor o igual a .5 redondear a la baja.
                        ValeDespensa = Decimal.Truncate(ValeDespensa)
                    End If

                    .Item("45").Total = ValeDespensa
                    ' The ceiling actually applied is SalarioMinimo times the day base, which
                    ' replaces the rounded value computed above.
                    mLimiteExentoValeDespensa = (SalarioMinimo * DiasTrabajados)
                    Dim ValeDespensaTotalExento As Double
                    ' The exempt part is the smaller of the vouchers and the ceiling. With a
                    ' minimum of 200 and 12 days the ceiling is 2400. Vouchers of 400 are then all
                    ' exempt and PGR1 receives 0, while vouchers of 3000 give 2400 exempt and 600
                    ' to PGR1.
                    ValeDespensaTotalExento = IIf((.Item("45").Total <= mLimiteExentoValeDespensa), .Item("45").Total, mLimiteExentoValeDespensa)
                    .Item("EX49").Total = ValeDespensaTotalExento
                    .Item("EXEN").Total += .Item("EX49").Total ' Total de las percepciones exentas.
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = ValeDespensaTotalExento
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes income-tax withholding 51 and subsidy SUPE from PGR1. PGR1 is turned into a monthly
    ''' figure, taxed with the bracket from GetTablaImpuestos113, and the result is scaled back to
    ''' the days worked. In periods after the first of the month, the accumulated PGR1, days, IMP1
    ''' and SUPE from mANUALES are included, so IMP1 and SUPE hold only the difference still due.
    ''' This method must run after every earning that adds to PGR1.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mRs As CLS_TRABAJADOR
            mRs = mTRABAJADOR
            With mCONCEPTOS
                If .Item("51").Capturado Then
                    ' A captured Cap1 is copied whatever its value, including zero and negative
                    ' values.
                    If .Item("51").Cap1 < 0 Or .Item("51").Cap1 > 0 Or .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If

                Else
                    ' The days for this period come from DVIG, DVAC and DPEND. The month-to-date
                    ' days come from the same three concepts in mANUALES.
                    Dim DiasTrabajados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    Dim DiasTrabajadosAnteriores As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                    Dim baseGravable As Double
                    If mPERIODO.IsMesInicio = True Then
                        If DiasTrabajados > 0 Then
                            ' In the first period of a month, only this period counts. PGR1 6000
                            ' over 15 days is 400 a day, times 30.4166, which gives 12166.64. With
                            ' zero days, PGR1 is used as is, without scaling.
                            baseGravable = .Item("PGR1").Total / DiasTrabajados * 30.4166
                        Else
                            baseGravable = .Item("PGR1").Total
                        End If
                    ElseIf DiasTrabajados + DiasTrabajadosAnteriores > 0 Then
                        ' In later periods, PGR1 already accumulated this month is combined with
                        ' this period's PGR1. For example, 6000 accumulated over 15 days plus 7000
                        ' over 15 days gives 13000/30*30.4166, about 13180.53.
                        baseGravable = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (DiasTrabajados + DiasTrabajadosAnteriores) * 30.4166
                    Else
                        baseGravable = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    Call CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravable)

                    Call CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravable)
                    Dim tabla3 As CLS_TABLAS_IMPUESTOS
                    ' The subsidy row tabla3 is looked up with the base computed above, before any
                    ' captured PGR1 amount below changes the base.
                    tabla3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravable)

                    ' A nonzero Cap1, Cap2 or Cap3 on PGR1, checked in that order, replaces
                    ' PGR1.Total. The base is then rebuilt from this period's days only, without
                    ' the accumulated days. For example, 5000 over 15 days gives about 10138.87.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        baseGravable = .Item("PGR1").Total / DiasTrabajados * 30.4166
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        baseGravable = .Item("PGR1").Total / DiasTrabajados * 30.4166
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        baseGravable = .Item("PGR1").Total / DiasTrabajados * 30.4166
                    End If

                    'corregir provisional para desvaloracion del salario minimo
                    Dim tabla As CLS_TABLAS_IMPUESTOS : tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravable)

                    ' The tax bracket found for the final base supplies the lower limit, the fixed
                    ' fee and the rate. The rate is stored as a percentage and is divided by 100
                    ' here.
                    Dim LimiteInferior As Double : LimiteInferior = tabla.LimiteInferior
                    Dim CuotaFija As Double : CuotaFija = tabla.CuotaFija
                    Dim Excedente As Double : Excedente = tabla.Excedente / 100
                    Dim IsptPeriodo As Double

                    ' For a bracket with lower limit 10000, rate 20% and fixed fee 1000, a base of
                    ' 12166.64 gives 2166.64*0.2 + 1000, about 1433.33 for the month.
                    IsptPeriodo = ((baseGravable - LimiteInferior) * Excedente) + CuotaFija

                    If mPERIODO.IsMesInicio = True Then
                        If DiasTrabajados > 0 Then
                            ' The monthly tax is scaled back to the days worked. For example,
                            ' 1433.33/30.4166*15 is about 706.85. With zero days the monthly
                            ' figure is kept as it is.
                            IsptPeriodo = IsptPeriodo / 30.4166 * DiasTrabajados
                        End If
                        .Item("IMP1").Total = IsptPeriodo
                    Else
                        If DiasTrabajados + DiasTrabajadosAnteriores > 0 Then
                            IsptPeriodo = IsptPeriodo / 30.4166 * (DiasTrabajados + DiasTrabajadosAnteriores)
                        End If
                        ' In later periods, the tax for all month-to-date days is reduced by the
                        ' IMP1 already accumulated this month, so IMP1 can come out negative.
                        .Item("IMP1").Total = IsptPeriodo - mANUALES.Item("IMP1").AcumuladoMensual

                    End If

                    Dim SubsidioPeriodo As Double

                    ' The subsidy is tabla3's fixed fee, prorated by days like the tax and, in
                    ' later periods, reduced by the SUPE already accumulated this month.
                    SubsidioPeriodo = tabla3.CuotaFija

                    If mPERIODO.IsMesInicio = True Then
                        'primer mes

                        .Item("SUPE").Total = (SubsidioPeriodo / 30.4166) * DiasTrabajados '! SUBSIDIO PAGADO POR LA EMPRESA.
                    Else
                        'siguientes meses
                        .Item("SUPE").Total = (SubsidioPeriodo / 30.4166) * (DiasTrabajados + DiasTrabajadosAnteriores) - mANUALES.Item("SUPE").AcumuladoMensual '! SUBSIDIO PAGADO POR LA EMPRESA.
                    End If

                    ' A nonzero Cap1, Cap2 or Cap3 on SUPE replaces the computed subsidy, even
                    ' though SUPE's Capturado flag is not checked.
                    If .Item("SUPE").Cap1 <> 0 Then
                        .Item("SUPE").Total = .Item("SUPE").Cap1
                    ElseIf .Item("SUPE").Cap2 <> 0 Then
                        .Item("SUPE").Total = .Item("SUPE").Cap2
                    ElseIf .Item("SUPE").Cap3 <> 0 Then
                        .Item("SUPE").Total = .Item("SUPE").Cap3
                    End If

                    ' Withholding is the tax less the subsidy, and only when that is positive.
                    ' IMP1 706.85 with SUPE 200 withholds 506.85, while SUPE 800 withholds 0. In
                    ' both cases 51S is set to 0.
                    Dim IsprAretener As Double = .Item("IMP1").Total - .Item("SUPE").Total

                    If IsprAretener > 0 Then
                        'Retener el 1
                        .Item("51").Total = IsprAretener
                        .Item("51S").Total = 0
                    Else
                        'Retener el 2
                        .Item("51").Total = 0
                        .Item("51S").Total = 0
                    End If

                    ' A negative IMP1 is moved, as a positive amount, into concept 800, and both
                    ' 51 and 51A are zeroed.
                    If .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' This runs for both the captured and the computed path, so a captured 51S
                ' replaces the zero set above.
                If .Item("51S").Capturado Then .Item("51S").Total = .Item("51S").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's social-security retention, concept 52. Each branch reads the latest
    ''' rates row from dbPORCIMSS and adds five parts: a part on the daily base above three times
    ''' SalarioMinimoDf, two parts on the whole base, and two parts whose base is capped at
    ''' IvstCount or CvstCount times SalarioMinimoDf. A salary movement inside the period splits the
    ''' days between the earlier and the current integrated salary. At the end, a daily salary at or
    ''' below GetSalarioMinimo_ cancels the retention.
    ''' </summary>
    Public Overrides Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPRD As CLS_PERIODO = mPERIODO
            Dim mRs As CLS_TRABAJADORc = mTRABAJADOR
            Dim msalariominimo = gPARAMS02.SalarioMinimoDf
            With mCTS
                ' This value is used only by the final check that zeroes 52 and 52A.
                Dim Salario_MinimoMaximo As Double = GetSalarioMinimo_(mRs, mPRD)

                Dim SalarioDF As DataRow() = Nothing
                Dim SalRE As DataRow = Nothing
                Dim SalAL As DataRow = Nothing
                Dim PronóstBajas As Integer
                Dim DíasBaja As Integer
                Dim OtrosDías As Integer
                Dim SBCAnterior As Double

                ' The last "R" movement is tried before the last "A" movement, and both are used
                ' only in the branch without a salary movement.
                SalAL = mTRABAJADOR.GetUltimoMovimiento(mPRD.FechaFinal, "R")
                SalRE = mTRABAJADOR.GetUltimoMovimiento(mPRD.FechaFinal, "A")

                Dim CuotaPatron As Double '<- Para cada valor: Patron = %Patron * # de días a retener
                Dim TotalMensualPatrón As Double
                Dim TotalMensualPatrónAnterior As Double
                Dim CuotaObrero As Double '<- Para cada valor: Obrero = %Obrero * # Dias a retener
                Dim RetPrestaPatrón As Double
                Dim RetPrestaObrero As Double
                Dim CuotaExentoPatrón As Double
                Dim CuotaExentoObrero As Double
                Dim RetIMSSAnterior As Double
                Dim CvtCount As Double
                Dim CvstCount As Integer
                Dim IvstCount As Integer
                Dim CotPatron As Double
                Dim CotObrero As Double

                'Si la prueba es al último día del mes se calcula igual que el normal

                If .Item("52").Capturado Then
                    ' A captured Cap1 is copied whatever its value, including zero.
                    If .Item("52").Cap1 < 0 Or .Item("52").Cap1 > 0 Or .Item("52").Cap1 = 0 Then
                        .Item("52").Total = .Item("52").Cap1
                    ElseIf .Item("52").Cap2 <> 0 Then
                        .Item("52").Total = .Item("52").Cap2
                    ElseIf .Item("52").Cap3 <> 0 Then
                        .Item("52").Total = .Item("52").Cap3
                    Else
                        .Item("52").Total = 0
                    End If
                Else

                    ' With no days in DVIG there is nothing to retain, and 52 is set to 0.
                    If .Item("DVIG").Total = 0 Then
                        .Item("52").Total = 0
                    Else 'Inicio del cáculo completo del imss
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            ' When the salary moved within the period, DVIG minus DiasMovimiento
                            ' days are priced with SalarioIntegradoAnterior and DiasMovimiento
                            ' days with SueldoIntegrado. For example, DVIG 15 and DiasMovimiento 5
                            ' give 10 days at the earlier base and 5 at the current one. DAUS days
                            ' are added to both segments.
                            Dim DiasTrabVig As Double = .Item("DVIG").Total - mTRABAJADOR.DiasMovimiento
                            Dim DiasTrabAnt As Double = mTRABAJADOR.DiasMovimiento
                            Dim AguinaldoDiarioAnt As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                            Dim AguinaldoDiarioVig As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                            SBCAnterior = mTRABAJADOR.SalarioIntegradoAnterior

                            ' Takes the most recent rates row with FECHA up to the period's end. When no row
                            ' matches, the rates keep their earlier values, which are zero on the
                            ' first read.
                            SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                            If SalarioDF.Length > 0 Then
                                Dim row As DataRow = SalarioDF(0)
                                CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)
                                CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                            End If

                            DíasBaja = DiasTrabVig
                            OtrosDías = .Item("DAUS").Total
                            PronóstBajas = .Item("DINC").Total

                            ' Only the base above three times SalarioMinimoDf counts, and a
                            ' negative result is clamped to 0. With a minimum of 200, a base of
                            ' 500 gives -100, which becomes 0. A base of 800 gives 200, and at a
                            ' rate of 1.1 over 10 days that is 200*0.011*10 = 22.
                            CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja + OtrosDías)
                            If (CuotaPatron < 0) Then CuotaPatron = 0

                            'Se multiplicará SBCAnterior por OtrosDías ahora que se sume el dia de la baja
                            CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja + OtrosDías)
                            TotalMensualPatrón = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja + OtrosDías)

                            'si el SD es menor a la UMA
                            If (mTRABAJADOR.SalarioIntegradoAnterior >= IvstCount * msalariominimo) Then
                                CuotaExentoObrero = msalariominimo * IvstCount * (RetPrestaObrero / 100) * DíasBaja
                            Else
                                CuotaExentoObrero = (mTRABAJADOR.SalarioIntegradoAnterior) * (RetPrestaObrero / 100) * DíasBaja
                            End If

                            If (mTRABAJADOR.SalarioIntegradoAnterior >= CvstCount * msalariominimo) Then
                                CuotaExentoPatrón = msalariominimo * CvstCount * (CvtCount / 100) * DíasBaja
                            Else
                                CuotaExentoPatrón = (mTRABAJADOR.SalarioIntegradoAnterior) * (CvtCount / 100) * DíasBaja
                            End If

                            If (CuotaPatron < 0) Then CuotaPatron = 0
                            ' This is the total for the first segment, priced at the earlier
                            ' integrated salary. The second segment below adds to it.
                            RetIMSSAnterior = CuotaPatron + CuotaObrero + TotalMensualPatrón + CuotaExentoObrero + CuotaExentoPatrón

                            '------------------------------------------------------------------------------------------
                            'Calculo con SBC a final de mes
                            '-------------------------------------------------------------------------------------------

                            AguinaldoDiarioAnt = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                            AguinaldoDiarioVig = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                            ' The second segment uses the current integrated salary and, below,
                            ' the DiasMovimiento days.
                            SBCAnterior = mTRABAJADOR.SueldoIntegrado

                            SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                            If SalarioDF.Length > 0 Then
                                Dim row As DataRow = SalarioDF(0)
                                CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)


                                CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                            End If

                            DíasBaja = DiasTrabAnt
                            OtrosDías = .Item("DAUS").Total
                            PronóstBajas = .Item("DINC").Total
                            CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja + OtrosDías)
                            If (CuotaPatron < 0) Then CuotaPatron = 0

                            'Se multiplicará SBCAnterior por OtrosDía, ahora que se sume el dia de hoy.
                            CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja + OtrosDías)
                            TotalMensualPatrónAnterior = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja + OtrosDías)

                            If (mTRABAJADOR.SueldoIntegrado >= IvstCount * msalariominimo) Then
                                CuotaExentoObrero = msalariominimo * IvstCount * (RetPrestaObrero / 100) * DíasBaja
                            Else
                                CuotaExentoObrero = ((mTRABAJADOR.SueldoIntegrado) * (RetPrestaObrero / 100)) * DíasBaja
                            End If

                            If (mTRABAJADOR.SueldoIntegrado >= CvstCount * msalariominimo) Then
                                CuotaExentoPatrón = (msalariominimo * CvstCount) * (CvtCount / 100) * DíasBaja
                            Else
                                CuotaExentoPatrón = ((mTRABAJADOR.SueldoIntegrado) * (CvtCount / 100)) * DíasBaja
                            End If

                            If (CuotaPatron < 0) Then CuotaPatron = 0
                            Dim RetIMSSNormal As Double = CuotaPatron + CuotaObrero + TotalMensualPatrónAnterior + CuotaExentoObrero + CuotaExentoPatrón
                            'Fin del cálculo normal con SBC al final de mes

                            .Item("52A").Total = 0
                            ' The retention is the sum of both segments, and 52A is set to 0.
                            .Item("52").Total = RetIMSSAnterior + RetIMSSNormal
                        Else
                            '******MODIFICACION POR SALARIO CAJA POPULAR CONVENCIONAL************                       
                            If SalAL IsNot Nothing Then
                                ' The last "R" movement's date is compared with the period bounds.
                                ' Each branch below prices DVIG plus DPEND days with
                                ' SueldoIntegrado.
                                If SalAL("fecha_movimiento") <= mPERIODO.FechaFinal And SalAL("fecha_movimiento") >= mPERIODO.FechaInicial Then
                                    Dim AguinaldoDiario As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                                    Dim AguinaldoDiarioNormal As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                                    SBCAnterior = mTRABAJADOR.SueldoIntegrado

                                    SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                                    If SalarioDF.Length > 0 Then
                                        Dim row As DataRow = SalarioDF(0)
                                        CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                        CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                        RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                        RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)
                                        CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                        CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                        IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                                    End If

                                    ' The days are DVIG plus DPEND. DINC days are removed from
                                    ' every part, and DAUS days are also removed from the two
                                    ' capped parts.
                                    DíasBaja = .Item("DVIG").Total + .Item("DPEND").Total
                                    OtrosDías = .Item("DAUS").Total
                                    PronóstBajas = .Item("DINC").Total

                                    ' When DAUS exceeds the days, both DAUS and DINC are ignored.
                                    ' For example, 15 days with DAUS 3 and DINC 2 price the three
                                    ' uncapped parts on 13 days and the capped parts on 10 days,
                                    ' while DAUS 20 leaves all parts on 15 days.
                                    If DíasBaja < OtrosDías Then
                                        OtrosDías = 0
                                        PronóstBajas = 0
                                    End If
                                    CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja - PronóstBajas)
                                    If CuotaPatron < 0 Then CuotaPatron = 0

                                    CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja - PronóstBajas)
                                    TotalMensualPatrón = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja - PronóstBajas)

                                    If (mTRABAJADOR.SueldoIntegrado >= IvstCount * msalariominimo) Then
                                        CuotaExentoObrero = (msalariominimo * IvstCount) * (RetPrestaObrero / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoObrero = ((mTRABAJADOR.SueldoIntegrado) * (RetPrestaObrero / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If (mTRABAJADOR.SueldoIntegrado >= CvstCount * msalariominimo) Then
                                        CuotaExentoPatrón = (msalariominimo * CvstCount) * (CvtCount / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoPatrón = ((mTRABAJADOR.SueldoIntegrado) * (CvtCount / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    .Item("52").Total = CuotaPatron + CuotaObrero + TotalMensualPatrón + CuotaExentoObrero + CuotaExentoPatrón
                                    .Item("52A").Total = 0
                                Else
                                    'Calculo normal
                                    Dim AguinaldoDiario As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                                    Dim AguinaldoDiarioNormal As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                                    ' A movement dated outside the period goes through the same
                                    ' computation and guard as the in-period branch above.
                                    SBCAnterior = mTRABAJADOR.SueldoIntegrado

                                    SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                    If SalarioDF.Length > 0 Then
                                        Dim row As DataRow = SalarioDF(0)
                                        CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                        CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                        RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                        RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)
                                        CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                        CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                        IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                                    End If

                                    DíasBaja = .Item("DVIG").Total + .Item("DPEND").Total
                                    OtrosDías = .Item("DAUS").Total
                                    PronóstBajas = .Item("DINC").Total

                                    If DíasBaja < OtrosDías Then
                                        OtrosDías = 0
                                        PronóstBajas = 0
                                    End If
                                    CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja - PronóstBajas)

                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja - PronóstBajas)
                                    TotalMensualPatrón = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja - PronóstBajas)

                                    If (mTRABAJADOR.SueldoIntegrado >= IvstCount * msalariominimo) Then
                                        CuotaExentoObrero = (msalariominimo * IvstCount) * (RetPrestaObrero / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoObrero = ((mTRABAJADOR.SueldoIntegrado) * (RetPrestaObrero / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If (mTRABAJADOR.SueldoIntegrado >= CvstCount * msalariominimo) Then
                                        CuotaExentoPatrón = (msalariominimo * CvstCount) * (CvtCount / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoPatrón = ((mTRABAJADOR.SueldoIntegrado) * (CvtCount / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    .Item("52").Total = CuotaPatron + CuotaObrero + TotalMensualPatrón + CuotaExentoObrero + CuotaExentoPatrón
                                    .Item("52A").Total = 0
                                    '***********************************************************************************************************
                                End If
                            ElseIf SalRE IsNot Nothing Then
                                ' With only an "A" movement, the computation matches the branches
                                ' above but has no guard: DAUS and DINC are used as read, even
                                ' when DAUS exceeds the days.
                                If SalRE("fecha_movimiento") <= mPERIODO.FechaFinal And SalRE("fecha_movimiento") >= mPERIODO.FechaInicial Then
                                    Dim AguinaldoDiario As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                                    Dim AguinaldoDiarioNormal As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                                    SBCAnterior = mTRABAJADOR.SueldoIntegrado

                                    SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                    If SalarioDF.Length > 0 Then
                                        Dim row As DataRow = SalarioDF(0)
                                        CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                        CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                        RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                        RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)
                                        CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                        CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                        IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                                    End If

                                    DíasBaja = .Item("DVIG").Total + .Item("DPEND").Total
                                    OtrosDías = .Item("DAUS").Total
                                    PronóstBajas = .Item("DINC").Total

                                    CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja - PronóstBajas)
                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja - PronóstBajas)
                                    TotalMensualPatrón = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja - PronóstBajas)

                                    If (mTRABAJADOR.SueldoIntegrado >= IvstCount * msalariominimo) Then
                                        CuotaExentoObrero = (msalariominimo * IvstCount) * (RetPrestaObrero / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoObrero = ((mTRABAJADOR.SueldoIntegrado) * (RetPrestaObrero / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If (mTRABAJADOR.SueldoIntegrado >= CvstCount * msalariominimo) Then
                                        CuotaExentoPatrón = (msalariominimo * CvstCount) * (CvtCount / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoPatrón = ((mTRABAJADOR.SueldoIntegrado) * (CvtCount / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    .Item("52").Total = CuotaPatron + CuotaObrero + TotalMensualPatrón + CuotaExentoObrero + CuotaExentoPatrón
                                    .Item("52A").Total = 0
                                Else
                                    'Calculo normal

                                    Dim AguinaldoDiario As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                                    Dim AguinaldoDiarioNormal As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                                    SBCAnterior = mTRABAJADOR.SueldoIntegrado

                                    SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                    If SalarioDF.Length > 0 Then
                                        Dim row As DataRow = SalarioDF(0)
                                        CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                        CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                        RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                        RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)
                                        CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                        CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                        IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                                    End If

                                    DíasBaja = .Item("DVIG").Total + .Item("DPEND").Total
                                    OtrosDías = .Item("DAUS").Total
                                    PronóstBajas = .Item("DINC").Total

                                    CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja - PronóstBajas)
                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja - PronóstBajas)
                                    TotalMensualPatrón = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja - PronóstBajas)

                                    If (mTRABAJADOR.SueldoIntegrado >= IvstCount * msalariominimo) Then
                                        CuotaExentoObrero = (msalariominimo * IvstCount) * (RetPrestaObrero / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoObrero = ((mTRABAJADOR.SueldoIntegrado) * (RetPrestaObrero / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If (mTRABAJADOR.SueldoIntegrado >= CvstCount * msalariominimo) Then
                                        CuotaExentoPatrón = (msalariominimo * CvstCount) * (CvtCount / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                    Else
                                        CuotaExentoPatrón = ((mTRABAJADOR.SueldoIntegrado) * (CvtCount / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                    End If

                                    If CuotaPatron < 0 Then CuotaPatron = 0
                                    .Item("52").Total = CuotaPatron + CuotaObrero + TotalMensualPatrón + CuotaExentoObrero + CuotaExentoPatrón
                                    .Item("52A").Total = 0
                                End If
                            Else 'existen mov

                                'Calculo normal

                                Dim AguinaldoDiario As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                                Dim AguinaldoDiarioNormal As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                                ' With no "R" or "A" movement found, the same computation runs
                                ' without the DAUS guard.
                                SBCAnterior = mTRABAJADOR.SueldoIntegrado

                                SalarioDF = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                                If SalarioDF.Length > 0 Then
                                    Dim row As DataRow = SalarioDF(0)
                                    CotPatron = IIf(Not IsDBNull(row!cpt), row!cpt, 0)
                                    CotObrero = IIf(Not IsDBNull(row!pdt), row!pdt, 0)
                                    RetPrestaPatrón = IIf(Not IsDBNull(row!crpt), row!crpt, 0)
                                    RetPrestaObrero = IIf(Not IsDBNull(row!ivt), row!ivt, 0)
                                    CvtCount = IIf(Not IsDBNull(row!cvt), row!cvt, 0)
                                    CvstCount = IIf(Not IsDBNull(row!cvst), row!cvst, 0)
                                    IvstCount = IIf(Not IsDBNull(row!ivst), row!ivst, 0)
                                End If

                                DíasBaja = .Item("DVIG").Total + .Item("DPEND").Total
                                OtrosDías = .Item("DAUS").Total
                                PronóstBajas = .Item("DINC").Total
                                CuotaPatron = (SBCAnterior - (msalariominimo * 3)) * (CotPatron / 100) * (DíasBaja - PronóstBajas)
                                If CuotaPatron < 0 Then CuotaPatron = 0
                                CuotaObrero = SBCAnterior * (CotObrero / 100) * (DíasBaja - PronóstBajas)
                                TotalMensualPatrón = SBCAnterior * (RetPrestaPatrón / 100) * (DíasBaja - PronóstBajas)

                                If (mTRABAJADOR.SueldoIntegrado >= IvstCount * msalariominimo) Then
                                    CuotaExentoObrero = (msalariominimo * IvstCount) * (RetPrestaObrero / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                Else
                                    CuotaExentoObrero = ((mTRABAJADOR.SueldoIntegrado) * (RetPrestaObrero / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                End If

                                If (mTRABAJADOR.SueldoIntegrado >= CvstCount * msalariominimo) Then
                                    CuotaExentoPatrón = (msalariominimo * CvstCount) * (CvtCount / 100) * (DíasBaja - OtrosDías - PronóstBajas)
                                Else
                                    CuotaExentoPatrón = ((mTRABAJADOR.SueldoIntegrado) * (CvtCount / 100)) * (DíasBaja - OtrosDías - PronóstBajas)
                                End If

                                If CuotaPatron < 0 Then CuotaPatron = 0
                                .Item("52").Total = CuotaPatron + CuotaObrero + TotalMensualPatrón + CuotaExentoObrero + CuotaExentoPatrón
                                .Item("52A").Total = 0
                            End If
                        End If 'Fin del cálculo del imss
                    End If
                End If

                'Se revierten retenciones del IMSS para que cuando el SDI sea menor al mínimo general no se hagan retenciones.
                If mTRABAJADOR.SueldoDiario <= Salario_MinimoMaximo Then
                    ' This check applies after every branch, including a captured amount: a daily
                    ' salary at or below GetSalarioMinimo_ cancels both 52 and 52A.
                    .Item("52").Total = 0
                    .Item("52A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, an extra tax on the taxable year-end bonus (30 minus EX30) and the taxable
    ''' vacation premium (21 minus EX21). Only concepts whose Reglamento is 86 take part. For each,
    ''' the monthly share of the taxable amount is added to the monthly salary, and the tax increase
    ''' over the salary alone becomes a rate. That rate is then applied to the whole taxable amount.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCTS As CLS_COLLECTION_CONCEPTOS
        Dim SueldoDiario, Ag1, Ag0, SCO1, SCO0, PV1, PV0, PVGravada, PVMensual As Double
        Dim DiasMes As Integer
        Dim ReglamentoS As New CLS_IMPUESTOS
        Dim ReglamentoAG As New CLS_IMPUESTOS
        Dim ReglamentoPV As New CLS_IMPUESTOS
        Try
            mCTS = mCONCEPTOS
            With mCTS
                DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' Despite its name, this variable holds the monthly salary: SueldoDiario 300 in a
                ' 30-day month gives 9000.
                SueldoDiario = mTRABAJADOR.SueldoDiario * DiasMes

                ReglamentoS.CalculoReglamento113_(SueldoDiario)

                'Total mensual de aguinaldo gravado.
                If mCTS.Item("30").Reglamento = 86 Then
                    ' For example, Total 6000 and EX30 5000 give 1000 taxable. Its monthly share
                    ' is 1000/365*30.4, about 83.29. If the tax on 9083.29 exceeds the tax on 9000
                    ' by 15, the rate is 15/83.29, about 0.18, and Ag1 is about 180.
                    Ag1 = mCTS.Item("30").Total - mCTS.Item("EX30").Total
                    Ag0 = (Ag1 / 365) * 30.4
                    SCO1 = SueldoDiario + Ag0
                    ReglamentoAG.CalculoReglamento113_(SCO1)
                    PV0 = ReglamentoAG.ISPT - ReglamentoS.ISPT
                    ' A zero monthly share means no extra tax, and the division is skipped.
                    If Ag0 <> 0 Then
                        PV1 = PV0 / Ag0
                        Ag1 = (Ag1 * PV1)
                    Else
                        Ag1 = 0
                    End If
                Else
                    Ag1 = 0
                End If
                'Total mensual de prima vacacional gravada.
                If mCTS.Item("21").Reglamento = 86 Then
                    ' The vacation premium follows the same steps with concepts 21 and EX21. PV0
                    ' is reused for this difference.
                    PVGravada = mCTS.Item("21").Total - mCTS.Item("EX21").Total
                    PVMensual = (PVGravada / 365) * 30.4
                    SCO0 = SueldoDiario + PVMensual
                    ReglamentoPV.CalculoReglamento113_(SCO0)
                    PV0 = ReglamentoPV.ISPT - ReglamentoS.ISPT
                    If PVMensual <> 0 Then
                        PV1 = PV0 / PVMensual
                        PV1 = PVGravada * PV1
                    Else
                        PV1 = 0
                    End If
                Else
                    PV1 = 0
                End If
                ' 51B is overwritten on each run, not accumulated.
                mCTS.Item("51B").Total = Ag1 + PV1

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C by applying the effective tax rate on the monthly salary to PGR3. A monthly
    ''' salary of 9000 taxed at 900 gives a rate of 0.1, and with PGR3 at 2000, 51C is 200. It takes
    ''' CLS_TRABAJADOR, not the CLS_TRABAJADORc used by most methods here.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasMes As Integer, SueldoCO As Double, SueldoCP As Double = 0, ISPTDifCompC As Double
        Dim Reglamento As New CLS_IMPUESTOS
        Try
            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCTS

                DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                SueldoCO = mTRABAJADOR.SueldoDiario * DiasMes
                Reglamento.CalculoReglamento113_(SueldoCO)
                SueldoCP = Reglamento.ISPT / SueldoCO
                ISPTDifCompC = .Item("PGR3").Total * SueldoCP
                mCTS.Item("51C").Total = ISPTDifCompC

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured union fee is written: Cap1 as the amount, or 0. When the concept is not
    ''' captured, Total is left unchanged.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount. When all are zero, or the
    ''' concept is not captured, Total is left unchanged.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund refund, concept 71. When not captured, it adds this period's 54
    ''' and 54A to their annual accumulations and subtracts the 71 already refunded this year. For
    ''' example, 500 + 500 + 6000 + 6000 - 2000 = 11000. The driver passes mANUALES as mACUMULADOS
    ''' and calls d_54_FONDO_AHORRO_ first, so 54 is current here.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAcum As CLS_COLLECTION_CONCEPTOS : mAcum = mACUMULADOS
                If .Item("71").Capturado Then
                    ' Si la captura es diferente de NULO. 
                    If .Item("71").Cap1 <> 0 Then
                        .Item("71").Total = .Item("71").Cap1
                    ElseIf .Item("71").Cap2 <> 0 Then
                        .Item("71").Total = .Item("71").Cap2
                    ElseIf .Item("71").Cap3 <> 0 Then
                        .Item("71").Total = .Item("71").Cap3

                    End If
                Else
                    ' -------------------------------------------------------------------------------------
                    ' Devolucion del fondo de ahorro AFECTANDO LOS ACUMULADOS.
                    ' -------------------------------------------------------------------------------------
                    .Item("71").Total = (.Item("54").Total + .Item("54A").Total + mAcum.Item("54").AcumuladoAnual + mAcum.Item("54A").AcumuladoAnual) - mAcum.Item("71").AcumuladoAnual
                    ' The whole refund is also recorded in EX44.
                    mCONCEPTOS.Item("EX44").Total = .Item("71").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the absence days DAUS for the period from three sources: the two fnGetFaltas
    ''' functions, and the rows of gdtFALTAS for this worker of type 'O' dated inside the period.
    ''' When Faltas3 is at least 1, Faltas3 times 0.1666 is added as well. For example, Faltas3 2,
    ''' Faltas31 1 and one 'O' row give 2 + 1 + 0.3332 + 1 = 4.3332. d_52_IMSS_ later reads this
    ''' total.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Rs As CLS_TRABAJADORc
        Dim msc As CLS_COLLECTION_CONCEPTOS
        Dim mprd As CLS_PERIODO
        Dim Faltas3, Faltas31, Prima_Dominical As Double
        Dim conteo As Integer = 0
        Try
            Rs = mTRABAJADOR
            msc = mCONCEPTOS
            mprd = mPERIODO

            Faltas3 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(Rs.Clave, mprd.FechaInicial, mprd.FechaFinal)
            Faltas31 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(Rs.Clave, mprd.FechaInicial, mprd.FechaFinal)
            ' The period bounds are written as dd/MM/yyyy strings between quotes, with the worker
            ' key inserted directly into the filter.
            Dim consultaFaltasx As String = "(cve146='" & Rs.Clave & "') and (fha194>='" & Format(mprd.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mprd.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            conteo = MOD_TABLAS.gdtFALTAS.Select(consultaFaltasx).Length

            If Faltas3 >= 1 Then
                ' ---------------------------------------------------------------------------------------
                ' (1.- Si tiene faltas entra la parte correspondiente a la prima dominical.)          
                ' ---------------------------------------------------------------------------------------
                ' Calcula la prima dominical.
                Prima_Dominical = (Faltas3 * 0.1666) ' Prima dominical.
                ' Conceptos.
                msc.Item("DAUS").Total = Faltas31 + Faltas3 + Prima_Dominical + conteo ' Movimiento de días no laborados.
            Else
                ' ---------------------------------------------------------------------------------------
                ' (2.- Si no tiene faltas solo entra la que no causa prima dominical.)   
                ' ---------------------------------------------------------------------------------------
                msc.Item("DAUS").Total = Faltas31 + Faltas3 + conteo ' Movimiento de días no laborados.
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The driver calls this only after concepts 32, 32A and 33 are filled, so the shared
            ' routine sees the settlement amounts.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Rs As CLS_TRABAJADOR : Rs = mTRABAJADOR
            ' Sets the net FINI only for cash or prepaid payment. TipoPago is trimmed and
            ' upper-cased first, so "efectivo " also matches. Any other payment type leaves FINI
            ' unchanged.
            If UCase(Rs.TipoPago.Trim) = "EFECTIVO" Or UCase(Rs.TipoPago.Trim) = "PREPAGO" Then
                ' El trbajador sea pagado bajo nómina. 
                Dim nRs As CLS_COLLECTION_CONCEPTOS : nRs = mCONCEPTOS
                nRs.Item("FINI").Total = (nRs.Item("PERC").Total - nRs.Item("DEDU").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Rs As CLS_TRABAJADOR : Rs = mTRABAJADOR
            ' This is the counterpart for card or cheque payment. Because the two sets of values
            ' never overlap, at most one of the two methods writes FINI.
            If UCase(Rs.TipoPago.Trim) = "TARJETA" Or UCase(Rs.TipoPago.Trim) = "CHEQUE" Then
                ' El trbajador sea pagado bajo nómina. 
                Dim nRs As CLS_COLLECTION_CONCEPTOS : nRs = mCONCEPTOS
                nRs.Item("FINI").Total = (nRs.Item("PERC").Total - nRs.Item("DEDU").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date, on or before today's date from
    ''' Date.Now. A hire day of 29 February becomes 28 February in non-leap years. The date is built
    ''' as a d/M/yyyy string and parsed with the invariant culture, so the machine's regional
    ''' settings do not change the result.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim strFecha As String : Dim Aniversario As Date
        Dim Mes As Integer : Mes = FechaIngreso.Month
        Dim Dia As Integer : Dia = FechaIngreso.Day
        If Mes = 2 And Dia = 29 Then
            'Desvalorar a 28 de febrero si el año no es bisiesto.
            If Date.IsLeapYear(Date.Now.Year) = False Then
                strFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            Else
                strFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            End If
        Else
            strFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
        End If

        Dim Ani As Date = DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim nDias As Integer
        ' A negative difference means this year's anniversary is still ahead, so last year's date
        ' is used. A hire day and month later than today therefore return the previous year.
        nDias = DateDiff(DateInterval.Day, Ani, Date.Now)
        ' An anniversary falling today gives 0 days, so this year's date is returned.
        If nDias >= 0 Then
            Aniversario = Ani
        Else
            'Ya pasó el aniversario desde hace un año.
            If Mes = 2 And Dia = 29 Then
                'Desvalorar a 28 de febrero si el año no es bisiesto.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    strFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    strFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                strFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            Aniversario = DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return Aniversario
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order on one shared concepts collection. The order
    ''' carries the data: day counts come first because salary, vouchers, tax and social security
    ''' read them, and earnings come before the totals and the tax. The PERC and DEDU totals are
    ''' rebuilt after the deductions so the net FINI reflects everything. An exception in one step
    ''' is caught by that step, and the sequence continues with the next call.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' ---------------------------------------------------------------------------------------
            ' (1.- Cálculo de los movimientos de tiempo.)          
            ' --------------------------------------------------------------------------------------- 
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG has to exist before p_01_SUELDO_FIN_, p_45_VALES_DESPENSA_, d_51_ISPT_ and
            ' d_52_IMSS_ read it.
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DAUS feeds the social-security day counts in d_52_IMSS_.
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '   ' -------------------------------------------------------------------------------------
            '   ' (2.-) PERCEPCIONES.
            '   ' ------------------------------------------------------------------------------------- 
            p_01_SUELDO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_HONORARIOS_ASIMILABLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05A_DIAS_PENDIENTES_B4_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Overtime runs after salary, so its taxable shares are added to the PGR1 that salary
            ' has already seeded.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '*** SE DEBE DE OCULTAR ESTE CONCEPTO PARA QUE NO SEA VISIBLE EN LOS BS.
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation adds its whole amount to PGR1, just after regular vacation
            ' runs.
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_TRASNVALE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_COMPENSACION_FIJA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_NOMINA_NO_COBRADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus needs mANUALES for the EX30 already exempted this year.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' CUENTAS POR PAGAR -------------------------------
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Retirement gratuity and indemnity take their amounts, months or days from
            ' mFINIQUITO.
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' -------------------------------------------------

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after concepts 32, 32A and 33 are filled.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44B_LiquidacionEjercicioAntFondoTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44C_LiquidacionEjercicioAntFondoEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Vouchers read DVIG, DVAC and DPEND, so they run after the day counts, and before the
            ' tax step that reads PGR1.
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' ----------------------------------------------------
            ' (3.-) DEDUCCIONES.                                  
            ' ----------------------------------------------------
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The perception, exempt and taxable totals are built before the balances and the tax
            ' are applied.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The "F" argument is passed to the shared balance-and-deduction routine, together
            ' with the LiqPrestamos flag.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax runs after every earning that adds to PGR1, and before 51B and 51C, which
            ' add their own tax amounts.
            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Social security runs after the day counts it reads (DVIG, DPEND, DAUS, DINC).
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The savings-fund deduction must come before d_71_DEVOLUCION_FONDO_AHORRO_, which
            ' reads concepts 54 and 54A.
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_DE_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61A_DIAS_PAGADOS_DE_MAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61B_AGUINALDOS_PAGADOS_DE_MAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_63_PRESTAMO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_GAFFETES_BOTONES_TARJETAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_CXC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' ---------------------------------------------------------------------------
            ' (4.-) TOTALES.                                                             
            ' ---------------------------------------------------------------------------
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is rebuilt just before this call and DEDU here, and the net FINI below
            ' subtracts one from the other.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' ---------------------------------------------------------------------------
            ' (3.-) PAGO POR LA NOMINA Y PAGADO EN EFECTIVO. (TESORERIA).               
            ' ---------------------------------------------------------------------------
            c_CHEQ_FINI_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Both payment-method steps run. Each writes FINI only when TipoPago matches its own
            ' values.
            c_TOTA_FINI_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' This is the last step, run after FINI is set.
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
