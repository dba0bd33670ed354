' Computes the concepts of a final settlement for a departing worker: overtime, vacations owed,
' vacation premium, the year-end bonus share, indemnity and seniority premium, then tax,
' deductions, net pay and provisions. Every method reads and writes entries of one shared concepts
' collection, keyed by string codes such as "10", "EX10" or "PGR1". The earnings methods split
' each Total into an Exento and a Gravado part, and several add their taxable share into PGR1 with
' +=. ProcesarCalculoFiniquito fixes the call order, because later steps read totals that earlier
' steps write. Each method catches its own exceptions and shows them in a message box, so the run
' goes on with whatever values were written before the failure.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

''' <summary>
''' Settlement variant of CLS_DALVOBEX. The calls in ProcesarCalculoFiniquito that are not defined
''' here, and the globals gPARAMS02 and gdtVACACIONESSALDOS, come from the base class or the
''' imported global module.
''' </summary>
Public Class CLS_DALVOBEX_fin
    Inherits CLS_DALVOBEX

    ''' <summary>
    ''' Overtime for a settlement. Concepts 10, 17 and 18 share one exempt cap: each later concept
    ''' only gets what EX10 (and EX17) left unused. Results go into the collection, and the declared
    ''' Object return value is never set.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    ' Only 10, 11 and EX10 are reset here, so 17, 18, EX17 and EX18 keep whatever
                    ' Total they held unless their branch below overwrites it.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0

                    ' The multiplier comes from the hours in concept 10 and is reused for the caps
                    ' of 17 and 18. For example, Cap1 = 6 gives 1 and Cap1 = 10 gives 2, which
                    ' doubles the cap.
                    Dim Tasax2 As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                    Dim EXENTOHORAS10 As Double

                    If .Item("10").Capturado = True Then
                        ' Cap1 holds hours and Cap2 holds a fixed amount. If both are set, or
                        ' neither is, Total stays at the 0 from the reset. Example: a daily wage
                        ' of 400 with Cap1 = 6 gives 400/8 × 2 × 6 = 600.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                        End If
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' Cap = daily base × 5 × multiplier. The base is the UMA when the
                        ' concept's Exento_UMA flag is set, otherwise the minimum wage. With a
                        ' base of 100 and a multiplier of 1, the cap is 500.
                        EXENTOHORAS10 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Tasax2

                        ' A worker earning at most the minimum wage gets the whole amount exempt,
                        ' and nothing is added to PGR1 on this path.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' Otherwise, half the total is exempt if that half fits under the cap.
                            ' With a total of 600 and a cap of 500, the exempt 300 fits, so 300 is
                            ' exempt and the other 300 goes into PGR1. If the half does not fit,
                            ' exactly the cap is exempt and the rest goes to PGR1.
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ElseIf (.Item("10").Total / 2) <= EXENTOHORAS10 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = EXENTOHORAS10
                            .Item("PGR1").Total += (.Item("10").Total - EXENTOHORAS10)
                            .Item("10").Exento = EXENTOHORAS10
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If


                    ' Concept 11 is paid at triple rate per hour, is never exempt, and its whole
                    ' total goes into PGR1. Only Cap1 is read here.
                    If .Item("11").Capturado = True Then
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    If .Item("17").Capturado = True Then
                        ' Concept 17 multiplies Cap1 by the full daily wage rather than an hourly
                        ' rate. For example, 400 × 2 × 1 = 800.
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        ' The cap is rebuilt from 17's own Exento_UMA flag. Tasax2 still comes
                        ' from concept 10.
                        EXENTOHORAS10 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Tasax2

                        ' The comparison below adds EX10 to half of 17. When the sum exceeds the
                        ' cap, 17 only receives the remainder: with a cap of 1000, EX10 = 300 and
                        ' a 17 total of 1600, the half (800) plus 300 exceeds 1000, so EX17 = 700
                        ' and 900 goes to PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= EXENTOHORAS10 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = EXENTOHORAS10 - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = EXENTOHORAS10 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                    ' Concept 18 uses the same rules as 17, but the cap left for it is reduced by
                    ' both EX10 and EX17.
                    If .Item("18").Capturado = True Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                        End If
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        EXENTOHORAS10 = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Tasax2

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else


                            If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= EXENTOHORAS10 Then
                                .Item("EX18").Total = .Item("18").Total / 2
                                .Item("PGR1").Total += .Item("18").Total / 2
                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = EXENTOHORAS10 - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = EXENTOHORAS10 - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If


                            ' If EX10 and EX17 already used up the cap, the remainder can come out
                            ' at or below zero, so the EX18 total is floored at 0.
                            If .Item("EX18").Total <= 0 Then
                                .Item("EX18").Total = 0
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay. A captured value wins. Otherwise the days are prorated from the
    ''' most recent anniversary up to the leave date.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With (mTRABAJADOR)
            With (mCONCEPTOS)
                Try
                    If .Item("20A").Capturado = True Then
                        ' Cap1 holds days, paid at the daily wage. Cap2 holds a fixed amount. The
                        ' whole result is taxable and added to PGR1, and the early Return skips
                        ' the automatic calculation.
                        If .Item("20A").Cap1 <> 0 Then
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
                        Return Nothing
                    End If

                    ' The anniversary date comes from fnUltimoAniversario. If the leave date falls
                    ' before it, the count starts one year earlier, so the period never begins
                    ' after the leave date.
                    Dim FechaCalculo As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    If mTRABAJADOR.FechaBaja < FechaCalculo Then
                        FechaCalculo = DateAdd(DateInterval.Year, -1, FechaCalculo)
                    End If

                    ' The +1 counts both end days. For example, an anniversary on Jan 1 and a
                    ' leave date on Mar 14 give 72 + 1 = 73 days.
                    Dim DiasTrabCalculo As Integer = DateDiff(DateInterval.Day, FechaCalculo, mTRABAJADOR.FechaBaja) + 1
                    ' Days owed = yearly entitlement / 365 × days worked. With 12 days and 73 days
                    ' worked, this gives 2.4 days, worth 960 at a daily wage of 400.
                    Dim DiasVacFiniquito As Double = mTRABAJADOR.PrestacionVacaciones / 365 * DiasTrabCalculo
                    Dim TotalVacaciones As Double = DiasVacFiniquito * mTRABAJADOR.SueldoDiario
                    Dim TotalPrima As Double = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed day count, so later steps and displays
                    ' see the prorated days.
                    .Item("20A").Cap1 = DiasVacFiniquito
                    .Item("20A").Total = TotalVacaciones
                    .Item("PGR1").Total += TotalVacaciones
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function


    ''' <summary>
    ''' Pays the remaining vacation balance. Unlike 20A, this result is fully taxable but is not
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With (mTRABAJADOR)
            With (mCONCEPTOS)
                Try
                    Dim DiasVacCalculo As Integer = 0
                    Dim Prestacion As Integer = 0
                    Dim Duracion As Integer = 0
                    If .Item("20B").Capturado = True Then
                        ' A captured Cap1 is stored in an Integer, so fractional days are rounded.
                        ' On this path Prestacion and Duracion stay 0, which then overwrites Cap2
                        ' and Cap3.
                        DiasVacCalculo = .Item("20B").Cap1
                    Else
                        ' Only when the settlement's PagaVac is exactly "SI" is the balance read
                        ' from the global saldos table. Single quotes in the key are doubled so
                        ' the DataTable filter expression stays valid. If there is no matching
                        ' row, the balance is 0, and if several rows match, the first one is used.
                        If mFINIQUITO.PagaVac = "SI" Then
                            Dim xrowc() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                            If xrowc.Length > 0 Then
                                DiasVacCalculo = xrowc(0).Item("SALDO")
                                Prestacion = xrowc(0).Item("PRESTACION")
                                Duracion = xrowc(0).Item("DURACION")
                                mCONCEPTOS.Item("20B").Cap1 = DiasVacCalculo
                                mCONCEPTOS.Item("20B").Cap2 = Prestacion
                                mCONCEPTOS.Item("20B").Cap3 = Duracion
                            End If
                        End If
                    End If

                    .Item("20B").Cap1 = DiasVacCalculo
                    .Item("20B").Cap2 = Prestacion
                    .Item("20B").Cap3 = Duracion
                    ' Total = balance days × daily wage. For example, 5 days × 400 = 2000.
                    .Item("20B").Total = DiasVacCalculo * mTRABAJADOR.SueldoDiario
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total
                Catch ex As Exception
                    MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Vacation premium for a settlement, followed by its exempt/taxable split and the EX21 total.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc _
                                                    , mPERIODO As CLS_PERIODO _
                                                    , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , mCONCEPTOsANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOsANUALES

            With (mCONCEPTOS("21"))
                Dim CalculoPrima As Double
                ' The exempt ceiling is 15 days of UMA or of the minimum wage, chosen by the
                ' concept's Exento_UMA flag.
                Dim xEXENTO As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim xTopeMensual As Double
                If .Capturado = True Then
                    ' Cap1 holds days priced at an average daily pay. That average is the sum of
                    ' the 01, 40, 41, 23 and 24 totals divided by the DVIG total. For example,
                    ' totals of 6000 over 15 days give 400, and Cap1 = 3 gives 1200.
                    If .Cap1 <> 0 Then
                        Dim FactorIntegracion As Double = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total
                        Dim Porcentaje As Double = 1
                        .Total = .Cap1 * FactorIntegracion * Porcentaje
                    Else
                        ' Cap2 is a fixed amount. Cap3 is a percentage applied to the 20A total,
                        ' so 25 on a 20A total of 960 gives 240.
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                Dim Porcentaje As Double = .Cap3
                                Dim FactorIntegracion As Double = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total
                                .Total = mCONCEPTOS.Item("20A").Total * (Porcentaje / 100)
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    'Verificar si aplica para prima vacacional proporcional
                    Dim FactorIntegracion As Double = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total
                    ' Without captured values, the premium is the worker's premium percentage of
                    ' the 20A total. This is why p_20A must run before this method.
                    .Total = mCONCEPTOS.Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                End If

                ' When annual accumulations are supplied, the ceiling left this year is 15 days
                ' minus the EX21 already accumulated. At the start of the year the full ceiling
                ' applies. Example: a ceiling of 1500 with 1000 accumulated leaves 500, so a
                ' premium of 1200 splits into 500 exempt and 700 taxable.
                If Not mCONCEPTOsANUALES Is Nothing Then
                    Dim ExentoAnual As CLS_CONCEPTO
                    ExentoAnual = mANUAL("EX21")
                    xTopeMensual = IIf(mPERIODO.IsAnioInicio, xEXENTO, xEXENTO - ExentoAnual.AcumuladoAnual)
                    ' The remaining ceiling is floored at 0 so the exempt part never goes
                    ' negative.
                    xTopeMensual = IIf(xTopeMensual > 0, xTopeMensual, 0)
                    If xTopeMensual > .Total Then
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    Else
                        .Exento = xTopeMensual
                        .Gravado = .Total - .Exento
                    End If
                Else
                    ' Without annual data, the full 15-day ceiling is applied to this payment
                    ' alone.
                    If xEXENTO < .Total And .Total > 0 Then
                        .Exento = xEXENTO
                        .Gravado = .Total - .Exento
                    Else
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    End If
                End If
                ' EX21 mirrors the exempt amount so the exempt totals computed later can include
                ' it.
                mCONCEPTOS.Item("EX21").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus share for a settlement. Unlike 20A and 32, a captured Cap1 here is an amount,
    ''' not days. The exempt split requires mANUALES; if it is Nothing, the exception is caught and
    ''' the split is skipped.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    If .Item("30").Capturado Then
                        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        Else
                            If .Item("30").Cap2 <> 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        End If
                    Else
                        Dim dPOSTERGADA As Date
                        ' The year comes from the leave date.
                        Dim fecha As String = "01/01/" & mTRABAJADOR.FechaBaja.Year.ToString
                        ' The string is converted to a Date using the current culture. Because day
                        ' and month are both 01, either order gives January 1.
                        dPOSTERGADA = fecha

                        ' Workers hired during the leave year count from their hire date instead
                        ' of January 1.
                        If mTRABAJADOR.FechaIngreso >= dPOSTERGADA Then
                            dPOSTERGADA = mTRABAJADOR.FechaIngreso
                        End If


                        Dim dbAusentismos As DataTable
                        Dim sqlAus As String
                        Dim nDiasAusentismos As Integer
                        ' Absences of types F, P, X and S between the start date and the leave
                        ' date are subtracted from the days. The filter uses the #MM/dd/yyyy# date
                        ' literal that DataTable.Select expects. With no absence table, the count
                        ' stays 0.
                        dbAusentismos = mTRABAJADOR.GetAusentismos
                        If Not dbAusentismos Is Nothing Then
                            sqlAus = "(fecha_ausentismo>=#" & Format(dPOSTERGADA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            nDiasAusentismos = dbAusentismos.Select(sqlAus).Length
                        End If

                        ' Example: a start of Jan 1 and a leave date of Mar 31 in a non-leap year
                        ' give 89 days, plus 1 for the inclusive end, so 90 days when there are no
                        ' absences. A leave date before the start date gives 0 days.
                        Dim DiasCalculo As Integer = DateDiff(DateInterval.Day, dPOSTERGADA, mTRABAJADOR.FechaBaja)
                        DiasCalculo -= nDiasAusentismos
                        If mTRABAJADOR.FechaBaja >= dPOSTERGADA Then
                            DiasCalculo += 1
                        Else
                            DiasCalculo = 0
                        End If
                        ' Bonus days = entitlement / 365 × days. With 15 days and 90 days worked,
                        ' that is about 3.70 days, or about 1479.45 at a daily wage of 400. Cap1
                        ' keeps the day figure.
                        Dim FactorDias As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim DiasAguinaldo As Integer = DiasCalculo
                        Dim TotalAguinaldo As Double = FactorDias * DiasAguinaldo * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = FactorDias * DiasAguinaldo
                        .Item("30").Total = TotalAguinaldo
                    End If

                    ' The exempt ceiling is 30 days of UMA or of the minimum wage, minus the EX30
                    ' already accumulated this year, and floored at 0.
                    Dim xRLM As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    xRLM = xRLM - mANUALES("EX30").AcumuladoAnual
                    xRLM = IIf(xRLM < 0, 0, xRLM)
                    ' The three cases are: the total is above the remaining ceiling (only the
                    ' ceiling is exempt), the total fits under it (the whole total is exempt), or
                    ' the ceiling is used up (nothing is exempt). With a ceiling of 3000 and
                    ' nothing accumulated, the 1479.45 above is fully exempt.
                    If .Item("30").Total > xRLM And xRLM > 0 Then
                        .Item("EX30").Total = xRLM
                        .Item("30").Exento = xRLM
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        If .Item("30").Total <= xRLM And xRLM > 0 Then
                            .Item("EX30").Total = .Item("30").Total
                            .Item("30").Exento = .Item("30").Total
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        Else
                            If xRLM = 0 Then
                                .Item("EX30").Total = 0
                                .Item("30").Exento = 0
                                .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity amount. Only Total and Cap1 are set here. The exempt split is left to
    ''' c_EXENTOS_INDEMNIZACION_, which runs afterwards.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With (mCONCEPTOS("32"))
                If .Capturado Then
                    ' Captured Cap1 holds days at the daily wage. Cap2 and Cap3 each hold a plain
                    ' amount, and the first non-zero value in that order wins.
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
                    ' Settlement fields are tried in this order: a fixed seniority amount, months,
                    ' days, then seniority days. Cap1 always ends up as a day count, for example
                    ' 6000 / 400 = 15 days.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    Else
                        ' Months are converted at 30 days each, so 3 months at 400 gives 90 days
                        ' and 36000.
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                        Else
                            ' This field is tested as a Boolean, so any non-zero value takes this
                            ' branch. If every field is 0, Total keeps its previous value.
                            If mFINIQUITO.IndeminizacionDias Then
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
    ''' Seniority premium. The daily wage used is capped at twice the UMA or the minimum wage,
    ''' chosen by the concept's AplicaUma text being "SI".
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim TopeUmaSm As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Captured Cap1 holds days at the capped wage. For example, a base of 100 gives a cap
            ' of 200, so a wage of 400 pays 200 per day. Cap2 is a fixed amount.
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > TopeUmaSm * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (TopeUmaSm * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If

                End If
            Else
                ' Total = capped wage × PrimaAntiguedad × Antiguedad. For example, 200 × 12 × 5 =
                ' 12000. Cap1 records the PrimaAntiguedad factor.
                If mTRABAJADOR.SueldoDiario > TopeUmaSm * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = TopeUmaSm * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a subclass can replace the settlement tax step. The work is delegated to
    ''' CalculaISRFiniquitoIncisoC, which receives the subsidy flag unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the indemnity exemption to EXENTOS_INDEMNIZACION_G_. It needs the totals from p_32
    ''' and p_33, which run first.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the whole settlement in dependency order. Day counts come first, then earnings, extra
    ''' perceptions, totals, tax, deductions, net pay and provisions. Reordering the calls changes
    ''' results, because many methods read totals that others write.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            ' DVIG is filled here before p_21 divides by it.
            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concepts 01, 23, 24, 40 and 41 are computed before p_21, which sums their totals for
            ' its daily average.
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_BONoEFICIENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_BONoCUMPLIMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_BONoEXITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_BENEFICIo2009_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Overtime runs before the vacation concepts. Its PGR1 additions accumulate together
            ' with those from 20A.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must come before p_21, since both the captured-percentage path and the default
            ' path of the premium read the 20A total.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            ' Indemnity and seniority premium must be computed before their exemptions at the next
            ' step.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' The "F" argument is passed to the shared perception routine for this run, as it is
            ' again for deductions below.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Totals are built after all earnings are final and before tax is computed.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement record decides whether the subsidy is paid.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_DIAS_NO_LABORADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65B_LLEGADAS_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_AYUDA_FUNERAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LLEGADA_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_DESCUENTO_HORAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_CONSUMO_RESTAURANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_TINTORERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions are totalled again after the deductions, so the net-pay step sees both
            ' up-to-date totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions run last, after every earning and deduction of the settlement is in
            ' place.
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
