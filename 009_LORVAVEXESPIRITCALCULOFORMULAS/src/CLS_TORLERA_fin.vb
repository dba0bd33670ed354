' Computes a worker's termination settlement by filling entries of a shared concept collection
' keyed by short codes. Each entry carries Cap1 to Cap3 inputs, a Capturado flag, and Total,
' Exento and Gravado outputs. Each method handles one concept: a captured value usually wins;
' otherwise the amount comes from salary, settlement dates, saldo tables or annual accumulations,
' and it is often split into exempt and taxable parts, with taxable shares added to PGR1 or PGR3.
' Methods pass results to one another only through the collection, so ProcesarCalculoFiniquito
' fixes their order: day counts, perceptions, totals, ISR and deductions, provisions, then final
' totals. Every method catches its own exceptions and shows them in a message box instead of
' rethrowing.
Imports System.Windows.Forms

Public Class CLS_TORLERA_fin : Inherits CLS_TORLERA
#Region "Variables Privadas"
    Private OPERACION As String

#End Region

#Region "Propiedades Privadas"

#End Region

#Region "Propiedades Publicas"

#End Region

#Region "Metodos Publicos"
#Region "Percepciones"
    ''' <summary>
    ''' Prices overtime for concepts 10, 11, 17 and 18 from SueldoDiario and the Cap1/Cap2 inputs.
    ''' It divides 10, 17 and 18 into exempt and taxable parts under one shared cap held in Factor.
    ''' The exempt parts land in EX10, EX17 and EX18, and every taxable part is added to PGR1, which
    ''' is increased here but never reset. Nothing is returned; all results stay in mCONCEPTOS.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only SueldoDiario is read from the worker in this method.
                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                ' Resets 10, 11 and EX10 so a recalculation does not add to a previous run. EX10
                ' must start at zero because 17 and 18 subtract it from their cap.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim Horas As Integer
                Dim Factor As Double
                ' Cap1 of 8 or less gives a multiplier of 1. Cap1 of 9 or more doubles the exempt
                ' cap used for 10, 17 and 18.
                Horas = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' When 10 is not captured, its Total and EX10 stay at the zero set above, so 17
                ' and 18 get the whole cap.
                If .Item("10").Capturado = True Then
                    ' Cap1 is priced as hours and Cap2 is taken as an amount. When both are
                    ' nonzero, neither branch runs and 10 stays at 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Double rate per hour. Daily salary 400 and 3 hours give 400 / 8 * 2 * 3
                        ' = 300.
                        .Item("10").Total = mTRAB.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    ' Cap2 alone is taken as the overtime amount. A Cap2 of 500 gives a Total of
                    ' 500.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exempt cap = daily base x 5 x Horas. A base of 100 with Horas 1 gives 500.
                    Factor = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * Horas
                    ' At or below SalarioMinimoDf the whole amount is exempt and nothing goes to
                    ' PGR1.
                    If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        ' Exento plus Gravado equals Total in each branch. In this branch Gravado
                        ' is 0.
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Half the amount is exempt up to the cap. Total 300 and cap 500 give 150
                    ' exempt and 150 added to PGR1.
                    ElseIf .Item("10").Total / 2 <= Factor Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        ' PGR1 accumulates across methods, so the taxable half is added to
                        ' whatever earlier perceptions left there.
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the cap, only the cap is exempt. Total 1400 and cap 500 give 500
                        ' exempt and 900 added to PGR1.
                        .Item("EX10").Total = Factor
                        .Item("PGR1").Total += (.Item("10").Total - Factor)
                        .Item("10").Exento = Factor
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                ' 11 uses only Cap1, as hours, and ignores Cap2. When 11 is not captured, its
                ' Total stays at the reset value of 0 and nothing reaches PGR1.
                If .Item("11").Capturado = True Then
                    ' Triple-rate hours are fully taxable. 400 / 8 * 3 * 2 = 300.
                    .Item("11").Total = mTRAB.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Unlike 10 and 11, neither 17 nor EX17 is reset at the start, so an uncaptured 17
                ' keeps its earlier Total and EX17.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Cap1 is priced as days at twice the daily salary. Daily salary 400 and 1
                        ' day give 800.
                        .Item("17").Total = mTRAB.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' 17 shares one cap with 10, so 10 must be computed first. Its exempt amount
                    ' EX10 is counted against the cap here.
                    Factor = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * Horas
                    ' This is the same low-salary test as for 10. At or below SalarioMinimoDf, the
                    ' whole 17 amount is exempt without looking at EX10.
                    If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' Half of 17 plus what 10 already exempted must fit the cap. A Total of 800
                    ' gives 400, and adding EX10 of 150 gives 550, which exceeds a cap of 500, so
                    ' the Else branch runs.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= Factor Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the cap left after EX10 is exempt. Cap 500 and EX10 150 leave 350.
                        .Item("EX17").Total = Factor - .Item("EX10").Total
                        ' PGR1 receives Total minus EX17. With Total 800 and EX17 350, 450 is
                        ' added.
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = Factor - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                If .Item("18").Capturado = True Then
                    ' Same pricing as 17: Cap1 is days at twice the daily salary, or Cap2 is an
                    ' amount. When both are nonzero, Total is left unchanged.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRAB.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ' Each of 10, 17 and 18 picks its own base through its Exento_UMA flag, so the
                    ' caps compared in this method may differ between concepts.
                    Factor = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * Horas
                    If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 shares the cap with both 10 and 17. This relies on EX10 and EX17
                        ' being set earlier in this method.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Factor Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The remainder of the cap after 10 and 17 is used. Cap 500 with EX10
                            ' 150 and EX17 350 leaves 0 for EX18, so the whole Total of 18 is
                            ' added to PGR1.
                            .Item("EX18").Total = Factor - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Factor - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' EX18 is floored at zero when EX10 and EX17 already use up the cap.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' A failure shows a dialog and returns. Entries already written keep their new values,
            ' and later methods in the sequence still run.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Sunday premium 19 from a count of Sundays. Cap2 is used when set; otherwise Cap1 is
    ''' used after exclusions for worker type, department, position and rest day. The exempt limit
    ''' is one daily base per Sunday. EX19 receives the exempt part and the excess is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    ' With Cap1 and Cap2 both 0 and no capture flag, 19 is left as it was. A
                    ' captured 19 with both caps at 0 passes this test, but neither branch below
                    ' prices it.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        ' A captured Cap2 takes precedence and skips the exclusion checks that
                        ' apply to Cap1.
                        If .Item("19").Cap2 <> 0 Then
                            ' Count x daily salary x PrimaDominical. 2 Sundays, 400 and 0.25 give
                            ' 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA picks either the UMA daily value or SalarioMinimoDf as
                            ' the exempt amount per Sunday.
                            Dim PrimaExenta As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exemption is one daily base per Sunday. A base of 100 and 2
                            ' Sundays exempt up to 200, and the rest goes to PGR1.
                            If .Item("19").Total > PrimaExenta * .Item("19").Cap2 Then
                                ' A Total of 300 for 2 Sundays at a base of 100 has a limit of
                                ' 200. EX19 becomes 200 and 100 goes to PGR1.
                                .Item("EX19").Total = PrimaExenta * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - PrimaExenta * .Item("19").Cap2)
                                .Item("19").Exento = PrimaExenta * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' This is reached only when Cap2 is 0. Each exclusion below returns from
                        ' the whole method before any amount is written.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr returns a position, so any substring match of the trimmed code
                            ' inside the list counts as excluded.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRAB.TipoTrabajador.Trim) Then
                                ' An excluded worker has the capture flag cleared and the method
                                ' exits. Total keeps whatever it held before.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Department keys are matched the same way as worker types: any
                            ' substring hit excludes the worker.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRAB.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Position keys follow the same substring rule.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRAB.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers whose rest day is Sunday get no premium.
                            If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' 3 Sundays at 400 with PrimaDominical 0.25 give 300. With a base of
                            ' 100 the exempt limit is 300, so Total is not above it and all 300 is
                            ' exempt.
                            .Item("19").Total = .Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim PrimaExenta As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > PrimaExenta * .Item("19").Cap1 Then
                                .Item("EX19").Total = PrimaExenta * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - PrimaExenta * .Item("19").Cap1)
                                .Item("19").Exento = PrimaExenta * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation 20A in days and amount, then publishes the day count to DVAC
    ''' and, when 21 is empty, to 21.Cap1. Captured values are used as given. Otherwise the F09
    ''' settlement key takes days from a factor table by whole years of service, and any other key
    ''' accrues PrestacionVacaciones per calendar day since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            With mCONCEPTO
                ' Captured 20A: Cap1 is a number of days priced at the daily salary. Otherwise
                ' Cap2 is an amount.
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        ' Captured 5 days at 400 give 2000.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRAB.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    ' A captured 20A is fully taxable and goes straight to PGR1.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' The key is trimmed before comparison. Any key other than F09 takes the
                    ' accrual path.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim DiasPrestacion As Double = 0
                        Dim dDiasTabajados As Integer
                        Dim pVacaciones As Double
                        Dim ImporteVacaiones As Double
                        Dim ImportePrimaVac As Double

                        ' fnUltimoAniversario is applied to FechaIngreso to get the anniversary
                        ' that opens the accrual span.
                        Dim FechaIniCalculo As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If the leave date falls before the computed anniversary, the start moves
                        ' back one year, so the span never begins after FechaBaja.
                        If mFINIQUITO.FechaBaja < FechaIniCalculo Then
                            FechaIniCalculo = DateAdd(DateInterval.Year, -1, FechaIniCalculo)
                        End If

                        ' Inclusive count: leaving on the start date counts as 1 day.
                        dDiasTabajados = DateDiff(DateInterval.Day, FechaIniCalculo, mFINIQUITO.FechaBaja) + 1

                        ' Vacation days accrue per calendar day. PrestacionVacaciones 12 over 146
                        ' days gives 12 / 365 * 146 = 4.8 days.
                        pVacaciones = mTRAB.PrestacionVacaciones / 365
                        ' DiasPrestacion starts at 0, so this addition acts as an assignment. The
                        ' result stays fractional.
                        DiasPrestacion += pVacaciones * dDiasTabajados

                        ' 4.8 days at 400 gives 1920.
                        ImporteVacaiones = DiasPrestacion * mTRAB.SueldoDiario
                        ImportePrimaVac = .Item("20A").Total * (mTRAB.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count. It becomes DVAC and may seed
                        ' 21.Cap1 after this If block.
                        .Item("20A").Cap1 = DiasPrestacion
                        .Item("20A").Total = ImporteVacaiones
                        ' Only this path adds vacation pay to PGR1. The F09 path below sets Total
                        ' without touching PGR1.
                        .Item("PGR1").Total += ImporteVacaiones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clears 21 so that the block after the If/ElseIf always reseeds it with
                        ' the day count computed here.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim DiasIngreso As Integer
                        Dim DiasPrestacion As Double
                        ' F09 uses whole years of service with a floor of 1.
                        DiasIngreso = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division truncates the quotient. 548 days give 1.
                        DiasIngreso = DiasIngreso \ 365
                        DiasIngreso = Convert.ToInt32(Decimal.Truncate(DiasIngreso))
                        DiasIngreso = IIf(DiasIngreso <= 0, 1, DiasIngreso)
                        DiasPrestacion = 0
                        ' Only the first row is used. A non-null table with no rows makes Rows(0)
                        ' throw, and the catch shows the message.
                        Dim dtBloqueFactor As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasIngreso)
                        If dtBloqueFactor IsNot Nothing Then
                            Dim FAC As DataRow = dtBloqueFactor.Rows(0)
                            ' A NULL VACACIONES_DIF counts as 0 days.
                            DiasPrestacion = IIf(Not (IsDBNull(FAC("VACACIONES_DIF"))), FAC("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = DiasPrestacion
                        ' VACACIONES_DIF days are priced at the daily salary: 12 days at 400 give
                        ' 4800.
                        .Item("20A").Total = DiasPrestacion * mTRAB.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If

                ' DVAC is rewritten here, after c_DVIG_DiasTrabajadosFIN and
                ' c_DNOM_DiasDeNominaFIN have already read the earlier DVAC. p_45A and d_56 read
                ' the new value.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' 21 is seeded only when it has no captured days, no Cap3 and no Cap1. A value the
                ' user entered for 21 is never overwritten.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays out the worker's stored vacation balance 20B at the daily salary. A capture supplies
    ''' the days in Cap1. Otherwise, when the settlement's PagaVac is "SI", the first row of
    ''' gdtVACACIONESSALDOS for the worker supplies SALDO, PRESTACION and DURACION.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRAB = mTRABAJADOR
                Dim mFNQ = mFINIQUITO
                ' Saldo, Prestacion and Duracion are Integers, so fractional values read from the
                ' row are rounded.
                Dim Saldo As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' With a capture, only Cap1 is used. Prestacion and Duracion are written back
                    ' as 0 below.
                    Saldo = .Item("20B").Cap1
                Else
                    ' This is an exact, case-sensitive match on "SI" without trimming. Any other
                    ' value leaves the balance at 0.
                    If mFNQ.PagaVac = "SI" Then
                        ' Only the first saldo row for the worker is used. With no row, all three
                        ' values stay 0.
                        Dim rSaldos() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + mFNQ.ClaveTrabajador + "'")
                        If rSaldos.Length > 0 Then
                            ' Assigning to an Integer rounds half to even, so a SALDO of 4.5
                            ' becomes 4 and 5.5 becomes 6.
                            Saldo = rSaldos(0)("SALDO")
                            Prestacion = rSaldos(0)("PRESTACION")
                            Duracion = rSaldos(0)("DURACION")
                            .Item("20B").Cap1 = Saldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                ' Always written back, so an uncaptured worker with no balance or PagaVac other
                ' than "SI" ends with 20B at 0.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion
                ' 6 balance days at 400 give 2400.
                .Item("20B").Total = Saldo * mTRAB.SueldoDiario
                .Item("20B").Exento = 0
                ' The balance is fully taxable and is not added to PGR1 here.
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses one of two prima vacacional helpers for 21 based on the capture state and Cap3. All
    ''' of the work happens in the chosen helper.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' p_20A marks 21 as captured whenever it seeds the day count. The proportional
                ' path therefore runs only when 21 arrives uncaptured with Cap3 zero and 20A did
                ' not seed it.
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional aguinaldo 30 and splits it against a yearly exempt cap, less the
    ''' exemption already accumulated in mANUALES. Captured amounts are used as given. Otherwise F09
    ''' uses whole years of service and a factor table, and any other key accrues
    ''' PrestacionAguinaldo per day from January 1 of the leave year, minus absence and
    ''' general-illness days.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                ' Only SueldoDiario, PrestacionAguinaldo, Clave and GetAusentismos are used from
                ' the worker.
                Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                ' Captured 30: Cap1 and Cap2 are both amounts, not days. Cap1 wins when both are
                ' set.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim mFechaInicioCalculo As Date
                        Dim DiasVacaiones As Integer
                        Dim dDiasTabajados As Integer
                        Dim DiasOtrosAucentismos As Integer
                        Dim DiasVacacionesT As Integer
                        Dim DiasIncapaciadadEnfermedad As Integer
                        Dim pVacaciones As Double
                        Dim ImporteVacaiones As Double

                        ' The year comes from FechaBaja. Hires within
                        ' that year start at their hire date.
                        mFechaInicioCalculo = CDate("01/01/" + mFINIQUITO.FechaBaja.Year.ToString)
                        If mFINIQUITO.FechaIngreso >= mFechaInicioCalculo Then
                            mFechaInicioCalculo = mFINIQUITO.FechaIngreso
                        End If

                        DiasOtrosAucentismos = 0
                        DiasIncapaciadadEnfermedad = 0

                        ' A Nothing table counts as zero absences.
                        Dim dtAusentimos As DataTable = mTRAB.GetAusentismos()
                        If dtAusentimos IsNot Nothing Then
                            ' DataTable.Select date literals use #MM/dd/yyyy#. Each matching
                            ' ausentismo row of type F, P, X, S or O removes one day.
                            Dim sFilterAusentismos As String = "(fecha_ausentismo>=#" + Format(mFechaInicioCalculo, "MM/dd/yyyy") + "#) AND " + _
                                                               "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " + _
                                                               "(tipo_ausentismo IN ('F','P','X','S','O'))"
                            ' Each matching row counts as one day, so two rows on the same date
                            ' count twice.
                            DiasOtrosAucentismos = dtAusentimos.Select(sFilterAusentismos).Length
                        End If

                        ' gdtINCAPACIDADES is a shared table, so this filter also restricts rows
                        ' to the worker key.
                        If gdtINCAPACIDADES IsNot Nothing Then
                            ' Each general-illness incapacity row (I, classification E) in the
                            ' window removes one more day.
                            Dim sFilterAusentismos As String = "(CLAVE_TRABAJADOR = '" + mTRAB.Clave + "') " + _
                                                           "and (fecha>='" + Format(mFechaInicioCalculo, "dd/MM/yyyy") + "' " + _
                                                           "and fecha<='" + Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") + "') " + _
                                                           "and (CLAVE_AUSENTISMO ='I') " + _
                                                           "and (clasificacion = 'E')"
                            ' A Nothing incapacity table leaves this count at 0.
                            DiasIncapaciadadEnfermedad = gdtINCAPACIDADES.Select(sFilterAusentismos).Length
                        End If
                        ' Inclusive day count. January 1 to March 31 gives 90.
                        DiasVacacionesT = DateDiff(DateInterval.Day, mFechaInicioCalculo, mFINIQUITO.FechaBaja) + 1

                        ' 90 days minus 5 absences gives 85 accrual days.
                        dDiasTabajados = DiasVacacionesT - (DiasOtrosAucentismos + DiasIncapaciadadEnfermedad)

                        ' PrestacionAguinaldo 15 over 85 days gives 15 / 365 * 85 = 3.49 days. At
                        ' 400 that is about 1397.
                        pVacaciones = mTRAB.PrestacionAguinaldo / 365
                        DiasVacaiones = dDiasTabajados
                        ImporteVacaiones = pVacaciones * DiasVacaiones * mTRAB.SueldoDiario
                        ' Cap1 records the fractional aguinaldo days, for example 15 / 365 x 85 =
                        ' 3.49.
                        .Item("30").Cap1 = pVacaciones * DiasVacaiones
                        .Item("30").Total = ImporteVacaiones
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim DiasVacacionesT As Integer
                        ' DiasPrestacion is an Integer, so a fractional AGUINALDO_DIF is rounded.
                        Dim DiasPrestacion As Integer
                        ' Inclusive days from hire to leave become whole years with a floor of 1,
                        ' as in the F09 branch of 20A.
                        DiasVacacionesT = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasVacacionesT = DiasVacacionesT \ 365
                        DiasVacacionesT = Convert.ToInt32(Decimal.Truncate(DiasVacacionesT))
                        DiasVacacionesT = IIf(DiasVacacionesT <= 0, 1, DiasVacacionesT)
                        DiasPrestacion = 0
                        ' This is the same factor lookup as in 20A but reads AGUINALDO_DIF. A
                        ' table with no rows throws at Rows(0), and the catch shows the message.
                        Dim dtBloqueFactor As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasVacacionesT)
                        If dtBloqueFactor IsNot Nothing Then
                            Dim FAC As DataRow = dtBloqueFactor.Rows(0)
                            ' A NULL AGUINALDO_DIF counts as 0 days. 15 days at 400 give 6000 for
                            ' 30.
                            DiasPrestacion = IIf(Not (IsDBNull(FAC("AGUINALDO_DIF"))), FAC("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = DiasPrestacion
                        .Item("30").Total = DiasPrestacion * mTRAB.SueldoDiario
                    End If
                End If

                ' The yearly exempt cap is 30 days of the base minus what was already exempt this
                ' year. A base of 100 gives 3000, and 1000 accumulated leaves 2000.
                Dim TopeExento As Double
                ' Exento_UMA chooses between UMA_Diario and SalarioMinimoDf as the base for the
                ' 30-day cap.
                TopeExento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' Subtracts the EX30 already accumulated this year in mANUALES.
                TopeExento -= mANUALES.Item("EX30").AcumuladoAnual
                ' A cap already used up leaves the whole amount taxable.
                TopeExento = IIf(TopeExento < 0, 0, TopeExento)
                ' A Total of 2500 against a cap of 2000 exempts 2000 and leaves 500 taxable. 30 is
                ' not added to PGR1 in this method.
                If .Item("30").Total > TopeExento And TopeExento > 0 Then
                    .Item("EX30").Total = TopeExento
                    .Item("30").Exento = TopeExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ' A Total within the remaining cap is fully exempt: 1200 under 2000 exempts all
                ' 1200.
                ElseIf .Item("30").Total <= TopeExento And TopeExento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf TopeExento = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets indemnization 32 in days (Cap1) and as an amount (Total). For settlements other than
    ''' F05 a capture wins; otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias is priced at SueldoDiario. F05 ignores captures and
    ''' prices the same sources at Cap3. No Exento, Gravado or PGR total is written here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                ' For F05 the captured values are ignored and the amount is always computed.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' A Cap2 of 15000 becomes the Total directly, with Cap1 left at 0.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The key is compared without Trim here, so only an exact "F05" takes the Cap3
                    ' branch.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The first nonzero source wins: AntiguedadMonto, then months, then
                        ' IndeminizacionDias, then AntiguedadDias. With all zero, 32 is left
                        ' untouched.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is back-computed as days. 12000 at 400 gives 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days: 3 months at 400 give a Cap1 of 90 and a
                            ' Total of 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            ' Days are priced at SueldoDiario: 45 days at 400 give 18000.
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05, Cap3 is the daily rate in place of SueldoDiario, so Cap3 must
                        ' be set before this runs.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            ' 3 months at a Cap3 of 500 give a Cap1 of 90 and a Total of 45000.
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 32A and adds it to PGR3 as fully taxable. A capture uses Cap1 or Cap2 as an amount.
    ''' Otherwise, F03 settlements and workers with an Antiguedad of 15 or more get years from
    ''' AntiguedadDias, rounded up at a fraction of 0.49. That figure is multiplied by Antiguedad x
    ''' 365 to give Cap1, which is priced at SueldoDiario.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                Dim topeEx As Double
                topeEx = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("32A").Capturado = True Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    Dim DiasIndemn As Double
                    ' The key is compared without Trim. When 32A is not captured, the key is not
                    ' F03 and Antiguedad is under 15, 32A keeps its previous Total, and that Total
                    ' is still added to PGR3 below.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        DiasIndemn = mFINIQUITO.AntiguedadDias
                        ' Years are rounded up when the fraction is 0.49 or more, otherwise kept
                        ' fractional. 2005 / 365 = 5.49 becomes 6, while 1900 / 365 stays 5.205.
                        DiasIndemn = DiasIndemn / 365

                        ' 2005 / 365 is about 5.493. Its fraction of 0.493 reaches 0.49, so
                        ' DiasIndemn becomes 6. Decimal.Truncate works on a Decimal conversion of
                        ' the Double.
                        If (DiasIndemn - Decimal.Truncate(DiasIndemn)) >= 0.49 Then
                            DiasIndemn = Decimal.Truncate(DiasIndemn) + 1
                        Else
                            DiasIndemn = mFINIQUITO.AntiguedadDias / 365
                        End If

                        ' DiasIndemn 6 with Antiguedad 5 gives a Cap1 of 6 x 1825 = 10950, and
                        ' Total is SueldoDiario times that figure.
                        .Item("32A").Cap1 = DiasIndemn * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If


                    ' Runs separately from the F03 test. When both hold, this recomputes the same
                    ' values.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        DiasIndemn = mFINIQUITO.AntiguedadDias
                        DiasIndemn = DiasIndemn / 365

                        If (DiasIndemn - Decimal.Truncate(DiasIndemn)) >= 0.49 Then
                            DiasIndemn = Decimal.Truncate(DiasIndemn) + 1
                        Else
                            DiasIndemn = mFINIQUITO.AntiguedadDias / 365
                        End If

                        .Item("32A").Cap1 = DiasIndemn * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1

                    End If
                End If

                ' Added to PGR3 even when captured and fully taxable here.
                ' c_EXENTOS_INDEMNIZACION_ runs later in the sequence.
                mCONCEPTOS.Item("PGR3").Total += mCONCEPTOS.Item("32A").Total

                ' Exento is set to 0, so Gravado equals Total whichever branch set it.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 into 32B only when captured; otherwise 32B keeps its Total. No exempt, taxable
    ''' or PGR entry is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets seniority premium 33. Captured Cap1 days are priced at the daily salary, capped at
    ''' twice the base, and Cap2 is an amount. Otherwise F03 settlements and workers with an
    ''' Antiguedad of 15 or more get PrimaAntiguedad days per rounded year of the settlement's
    ''' Antiguedad, at the same capped salary. Cap1 then holds PrimaAntiguedad. No exempt or taxable
    ''' split is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim topeEx As Double
            ' AplicaUma "SI" selects UMA_Diario as the base; any other value selects
            ' SalarioMinimoDf.
            topeEx = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The salary is capped at twice the base. A base of 100 and salary 400 price
                    ' each day at 200.
                    If mTRABAJADOR.SueldoDiario > topeEx * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (topeEx * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    ' A captured Cap2 is used as the amount without the salary cap.
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' This is an exact match on "F03" without Trim. When the key is not F03 and
                ' Antiguedad is under 15, 33 keeps whatever it held.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim mAntiguedad As Double = mFINIQUITO.Antiguedad
                    ' Years are rounded half-up at 0.49. 7.6 becomes 8, and 7.3 becomes 7.
                    If (mAntiguedad - Decimal.Truncate(mAntiguedad)) >= 0.49 Then
                        mAntiguedad = Decimal.Truncate(mAntiguedad) + 1
                    Else
                        mAntiguedad = Decimal.Truncate(mAntiguedad)
                    End If

                    ' The daily salary is compared with twice the base. A salary of 400 against a
                    ' base of 100 uses 200.
                    If mTRABAJADOR.SueldoDiario > topeEx * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Capped salary x PrimaAntiguedad x years. 200 x 12 x 8 = 19200.
                        mCONCEPTOS.Item("33").Total = (topeEx * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' A salary of 150 is under a cap of 200, so the premium is 150 x 12 x 8 =
                        ' 14400.
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedad
                    End If
                End If

                ' The threshold reads the worker's Antiguedad, while the year count reads the
                ' settlement's Antiguedad.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' Same rounding and pricing as the F03 block. When both conditions hold, the
                    ' same result is computed twice.
                    Dim mAntiguedad As Double = mFINIQUITO.Antiguedad
                    If (mAntiguedad - Decimal.Truncate(mAntiguedad)) >= 0.49 Then
                        mAntiguedad = Decimal.Truncate(mAntiguedad) + 1
                    Else
                        mAntiguedad = Decimal.Truncate(mAntiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > topeEx * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (topeEx * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into 40B, then adds 40B to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Premio Puntualidad
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' Adds whatever 40B holds. That includes a value left by p_40_PremioPuntualidad,
                ' which runs just before, when nothing was captured.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, sets 41A from Cap2, or from Cap1 when Cap2 is 0, and mirrors it into 53E. In
    ''' all cases it adds 41A to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        ' A captured Cap2 of 300 wins over any Cap1.
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' 53E is written only in the captured case; otherwise it keeps its earlier
                    ' value.
                    .Item("53E").Total = .Item("41A").Total
                End If

                ' Adds 41A even when it was not captured, so a total set by p_41_PremioAsistencia
                ' also reaches PGR1.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, prices 41C as Cap1 days at the daily salary, and that amount also replaces
    ''' 40B. In all cases 41C is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB = mTRABAJADOR
                If .Item("41C").Capturado Then
                    ' 2 days at 400 give 800 for both 41C and 40B.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRAB.SueldoDiario
                    ' 40B takes the 41C amount and is marked fully taxable. PGR1 already received
                    ' 40B's earlier total in p_40B, so only 41C is added to PGR1 here.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' Adds whatever 41C holds, including a value left by earlier methods when it was
                ' not captured.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker side of the savings fund in 44, all of it exempt. Captured values use
    ''' Cap1, Cap2 or Cap3 as an amount. Otherwise the amount is the 54 balance from mSALDOS plus
    ''' the current 42 contribution. EX44 is assigned the exempt amount, and p_44A then adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    ' Captured amounts are fully exempt. No Gravado is written in this method.
                    .Exento = .Total
                    ' Plain assignment. This resets EX44 for the settlement before p_44A
                    ' accumulates onto it.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When mSALDOS has no 54 entry, 44 keeps its prior Total and Exento, and 42 is
                    ' added to them.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Adds the current 42 contribution on top of the 54 balance. If there is no 54
                    ' balance, 42 is added to whatever 44 already held.
                    .Total += mCONCEPTOS.Item("42").Total
                    ' Exento follows Total, so 44 stays fully exempt: a balance of 5000 plus 42 of
                    ' 200 gives 5200 in both.
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the company side of the savings fund in 44A the same way as 44, using the 54A
    ''' balance, and adds its exempt amount to EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    .Exento = .Total
                    ' Accumulates onto the EX44 value that p_44 set.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' Same as 44, but on the 54A balance.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers 45 from payroll days and a factor based on worker type, or from
    ''' captures. The result is split against a cap of one daily base per payroll day. The exempt
    ''' amount is written to EX49 and to 49, and added to EXEN; the rest of 45 goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            Dim gPERIODO = mPERIODO
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                Dim mANUAL = mANUALES
                Dim mTrabAnterior = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, gPERIODO.Ejercicio, gPERIODO.MesAcumula)
                Dim mTrabActual = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, gPERIODO.Ejercicio, gPERIODO.MesAcumula)
                Dim DiasNomina As Integer
                Dim TopeExento As Double

                ' DNOM is preferred when both DVIG and DNOM are set. With both zero, DiasNomina
                ' starts at 0.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiasNomina = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasNomina = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiasNomina = .Item("DNOM").Total
                End If

                ' SEPD and DPEND days are added after DNOM or DVIG is chosen: 12 + 1 + 2 = 15.
                DiasNomina += (.Item("SEPD").Total + .Item("DPEND").Total)
                ' The 30-day figure is divided back by 30 below, so only the daily base and
                ' DiasNomina decide the cap.
                TopeExento = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' The exempt cap is the daily base per payroll day. A base of 100 over 15 days
                ' gives 1500.
                TopeExento = (TopeExento / 30) * DiasNomina
                Dim Valor As Double = 0

                ' Total is cleared first, so a failure in the computation below leaves 45 at 0.
                .Item("45").Total = Valor
                If .Item("45").Capturado Then
                    Valor = .Item("45").Cap1
                    ' A nonzero Cap2 overrides Cap1. It also skips the exempt split below.
                    If .Item("45").Cap2 <> 0 Then Valor = .Item("45").Cap2
                Else
                    Dim mFactor As Double
                    ' Worker types starting with "S" use ValesDespensaSp. All others use
                    ' ValesDespensaCp.
                    If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFactor = gPARAMS02.ValesDespensaSp
                    Else
                        mFactor = gPARAMS02.ValesDespensaCp
                    End If
                    ' 400 x 15 x 0.1 = 600.
                    Valor = mTRAB.SueldoDiario * DiasNomina * mFactor
                End If

                .Item("45").Total = Valor

                ' The exempt split runs only when Valor is nonzero and Cap2 is 0. Otherwise EX49,
                ' EXEN and PGR1 are not touched.
                If Valor <> 0 And .Item("45").Cap2 = 0 Then
                    ' Valor is limited to the cap when Valor plus the month's accumulated 45
                    ' exceeds the cap and the cap is positive.
                    If TopeExento > 0 AndAlso Valor + mANUAL.Item("45").AcumuladoMensual > TopeExento Then Valor = TopeExento
                    ' A fraction above 0.5 rounds up and exactly 0.5 rounds down: 600.6 gives 601
                    ' and 600.5 gives 600.
                    If Valor - CType(Decimal.Truncate(Valor), Double) > 0.5 Then
                        Valor = CType(Decimal.Truncate(Valor) + 1, Double)
                    Else
                        Valor = CType(Decimal.Truncate(Valor), Double)
                    End If

                    ' The whole 45 total is exempt while it plus the month's accumulated amount
                    ' stays within the cap. Otherwise the cap is exempt.
                    Dim Exento As Double = IIf((.Item("45").Total + mANUAL.Item("45").AcumuladoMensual) <= TopeExento, .Item("45").Total, TopeExento)

                    .Item("EX49").Total = Exento

                    ' EXEN and PGR1 are increased, not reset. A Total of 1800 with 1500 exempt
                    ' adds 1500 to EXEN and 300 to PGR1.
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = Exento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRAB.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes voucher complement 45A only when captured. Cap2 is taken as an amount; otherwise
    ''' Cap1 is prorated over 30 payroll days and limited to a rounded 30-day base cap. Whatever 45A
    ''' holds is added to PGR1 as fully taxable; when it is not captured, that amount is 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrab = mTRABAJADOR
                Dim mANUAL = mANUALES
                Dim PERIODO = mPERIODO
                ' Cleared first, so an uncaptured 45A adds 0 to PGR1.
                .Item("45A").Total = 0
                mTrab.LoadKardexBasico()

                Dim DiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                ' Payroll days: DVIG + DVAC + SEPD + DPEND - DAUS + DIASO.
                Dim DiasNomina As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' For example, DVIG 12 + DVAC 3 + SEPD 0 + DPEND 2 - DAUS 1 + DIASO 0 gives 16.
                DiasNomina -= (.Item("DAUS").Total)

                DiasNomina += (.Item("DIASO").Total)

                Dim DiasNominaM As Double = mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("DVAC").AcumuladoMensual + mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual
                DiasNominaM -= (mANUAL.Item("DAUS").AcumuladoMensual)
                DiasNominaM += (mANUAL.Item("DIASO").AcumuladoMensual)

                Dim MontoTopeExento As Double = 0
                ' The monthly cap is 30 days of the base, rounded to whole units.
                MontoTopeExento = (CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30)
                ' Math.Round uses round-half-to-even: 3007.5 becomes 3008 and 3006.5 becomes 3006.
                MontoTopeExento = Math.Round(MontoTopeExento, 0)
                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is a monthly amount prorated over 30. 1200 over 20 days gives 800,
                        ' limited to the cap. When 45A is not captured, it stays 0.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasNomina
                        If (.Item("45A").Total > MontoTopeExento) Then
                            .Item("45A").Total = MontoTopeExento
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the savings-box payout 49Y from a capture, checking Cap1, Cap2 and Cap3 in order, or
    ''' else from the 64 balance in mSALDOS. With no 64 entry and no capture, 49Y keeps its Total.
    ''' No exempt or taxable split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        ' A 64 balance of 3200 becomes the whole 49Y Total.
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets interest 49Z only from a capture, checking Cap1, Cap2 and Cap3 in order; otherwise 49Z
    ''' keeps its Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function
#End Region

#Region "Deducciones"
    ''' <summary>
    ''' Delegates the settlement ISR computation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with
    ''' the same arguments. It is Overridable, so a subclass can replace the ISR step that
    ''' ProcesarCalculoFiniquito calls.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets deduction 53 from Cap1 when captured. Otherwise it mirrors 45.Total, and a negative 45
    ''' gives 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else

                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        ' A 45 of 600 gives a 53 of 600.
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 54B to the fund amount to return. It comes from a capture, or else from both fund
    ''' balances plus twice the current 42, minus what 54B already accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' The annual accumulation of 54B is subtracted so that amounts already returned this
            ' year are not returned again.
            Dim PercepcionAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                    ' Without a 54 entry the computation is skipped even if 54A exists, and 54B
                    ' keeps its Total. A missing 54A on its own counts as 0.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Both fund balances plus twice the current 42, minus what 54B already
                        ' returned this year. 5000 + 5000 + 400 - 0 = 10400.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - PercepcionAnual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes housing-credit discount 56. Captures win. Otherwise Tipo_mov_infonavit 1 gives 0,
    ''' and credit types 1 to 4 take a day count, either proportional credit days minus faltas and
    ''' incapacities or the sum of payroll day concepts. The days are priced by type: a percentage
    ''' of integrated salary for 1 and 4, a monthly amount for 2, and a multiple of the base over
    ''' Dias_Bim for 3.
    ''' </summary>
    Public Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gPERIODO = mPERIODO
            Dim mTRAB = mTRABAJADOR
            Dim DiasNoPagados, Dias, ImporteDia, IntegradoDiario, DescuentoVsm As Double
            Dim mRows() As DataRow

            ' Calendar days of the month that holds the period's start date. February in a
            ' non-leap year gives 28.
            Dim DIASMES As Double = Date.DaysInMonth(gPERIODO.FechaInicial.Year, gPERIODO.FechaInicial.Month)
            With mCONCEPTOS.Item("56")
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
                    ' Tipo_mov_infonavit 1 zeroes the discount. Credit types outside 1 to 4 leave
                    ' 56 untouched.
                    If mTRAB.Tipo_mov_infonavit <> 1 Then
                        If mTRAB.TipoCredito = 1 Or mTRAB.TipoCredito = 2 Or mTRAB.TipoCredito = 3 Or mTRAB.TipoCredito = 4 Then
                            If mTRAB.InfonavitProporcional = True Then
                                ' Proportional mode: credit days minus faltas and incapacities
                                ' since the credit started, floored at 0.
                                Dias = mTRABAJADOR.DiasCalculoInfonavit
                                Dim strFiltroFaltas = "(cve146='" + mTRAB.Clave.Trim + "') and (fha194>='" + Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(gPERIODO.FechaFinal, "dd/MM/yyyy") + "') and (tipo IN ('F','O','P','R','S'))"
                                ' Each faltas row of type F, O, P, R or S between the credit start
                                ' and the period end is one unpaid day.
                                Dim rFaltas() As DataRow = gdtFALTAS.Select(strFiltroFaltas)
                                DiasNoPagados = rFaltas.Length
                                ' Incapacities of classification I, M or T in gdtINCAPACIDADES
                                ' within the same window are added to the unpaid days.
                                strFiltroFaltas = "(CLAVE_TRABAJADOR='" + mTRAB.Clave.Trim + "') and (FECHA>='" + Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(gPERIODO.FechaFinal, "dd/MM/yyyy") + "') and (clasificacion in ('I','M','T'))"
                                rFaltas = gdtINCAPACIDADES.Select(strFiltroFaltas)
                                DiasNoPagados += rFaltas.Length
                                Dias -= DiasNoPagados
                                If Dias <= 0 Then Dias = 0
                            Else
                                ' Otherwise the days are DVIG + DVAC + DIASC + DPEND + SEPD.
                                Dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            End If

                            If mTRAB.TipoCredito = 1 Or mTRAB.TipoCredito = 4 Then
                                ' Credits granted on or before this date take the percentage from
                                ' the band table. The band is the integrated salary in multiples
                                ' of the base.
                                If mTRAB.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    Dim tSMM, Ms As Double
                                    tSMM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Integrated salary 500 with base 100 gives 5. The band must
                                    ' satisfy lower < 5 <= upper.
                                    Ms = mTRAB.SueldoIntegrado / tSMM
                                    mRows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Ms & " AND Rango_superior >= " & Ms)
                                    ' With no matching band, DescuentoVsm stays 0 and the discount
                                    ' below is 0.
                                    If mRows.Length > 0 Then
                                        If mTRAB.ValorCredito = 20 Then
                                            ' ValorCredito 20 reads the "20%" column of the first
                                            ' matching band row, and the next two branches read
                                            ' "25%" and "30%" the same way.
                                            DescuentoVsm = mRows(0)("20%")
                                        ElseIf mTRAB.ValorCredito = 25 Then
                                            DescuentoVsm = mRows(0)("25%")
                                        ElseIf mTRAB.ValorCredito = 30 Then
                                            DescuentoVsm = mRows(0)("30%")
                                        Else
                                            ' A ValorCredito other than 20, 25 or 30 is used
                                            ' directly as the percentage.
                                            DescuentoVsm = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    DescuentoVsm = mTRABAJADOR.ValorCredito
                                End If
                                ' Percentage of integrated salary over the days. 20 x 500 x 15 /
                                ' 100 = 1500.
                                .Total = (DescuentoVsm * (mTRAB.SueldoIntegrado * Dias)) / 100
                                IntegradoDiario = mTRAB.SueldoIntegrado
                                ImporteDia = DescuentoVsm / 100
                            ElseIf mTRAB.TipoCredito = 2 Then
                                ' A fixed monthly amount prorated by the calendar days of the
                                ' period's month. 3000 / 30 x 15 = 1500.
                                .Total = mTRAB.ValorCredito / DIASMES * Dias
                                ImporteDia = mTRAB.ValorCredito / 30
                            ElseIf mTRAB.TipoCredito = 3 Then
                                Dim tSMM As Double
                                tSMM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Base x ValorCredito x 2 over the period's Dias_Bim, times days
                                ' plus DAUS. 100 x 10 x 2 / 60 x 15 = 500.
                                .Total = (tSMM * mTRAB.ValorCredito * 2) / gPERIODO.Dias_Bim * (Dias + mCONCEPTOS.Item("DAUS").Total) 'Mes de 30 días ó bimestres de 60 días (Quincenas)
                                ImporteDia = (tSMM * mTRAB.ValorCredito) / 30
                            End If
                        End If
                    Else
                        ' Tipo_mov_infonavit 1 forces 56 to 0, and d_66 then sees 56 at 0 and also
                        ' gives 0.
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues 58 as a captured Cap1, a flat CuotaSindicalMonto, or 3% of the daily
    ''' salary per payroll day. An uncaptured 58 gets an amount only when DVIG is nonzero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB = mTRABAJADOR
                Dim tSMM As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Valor As Double = 0
                ' Cleared first, so a worker who matches neither branch below ends with 58 at 0.
                .Item("58").Total = Valor
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' And binds tighter than Or. The test is therefore either (category "S", a
                        ' nonzero flat amount and a company outside the listed keys) or (company
                        ' "005" with a ClaveSucursal other than "005"). The second part alone
                        ' grants the flat amount.
                        If mTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRAB.ClaveCompania.Trim <> "001" And mTRAB.ClaveCompania.Trim <> "002" And mTRAB.ClaveCompania.Trim <> "003" And mTRAB.ClaveCompania.Trim <> "004" And mTRAB.ClaveCompania.Trim <> "006" And mTRAB.ClaveCompania.Trim <> "012" And mTRAB.ClaveCompania.Trim <> "009") Or (mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRAB.CategoriaFactor.Trim = "S" Then
                            ' Payroll days for the percentage are DVIG + DPEND - DAUS, for example
                            ' 12 + 1 - 1 = 12.
                            Dim DiasNomina As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            ' 3% of the daily salary per payroll day. 400 x 0.03 x 12 = 144.
                            .Item("58").Total = mTRAB.SueldoDiario * 0.03 * DiasNomina
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured Cap1 for life insurance 58A, or tops it up to a monthly 69. Either happens
    ''' only for companies "009" and "012", category "S" and at least one DNOM day.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUAL = mANUALES
                Dim mTRAB = mTRABAJADOR
                ' Outside this condition a captured value is not applied either, and 58A keeps its
                ' prior Total.
                If (mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012") AndAlso (mTRAB.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' Tops up the month to 69. 40 already deducted gives 29. At 69 or more,
                        ' Total is left as it was.
                        If mANUAL.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUAL.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as 58A, applied to 58B with a monthly target of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUAL = mANUALES
                Dim mTRAB = mTRABAJADOR
                If (mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012") AndAlso (mTRAB.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' Tops up the month to 5, as in 58A.
                        If mANUAL.Item("58B").AcumuladoMensual < 5 Then
                            ' With 3 already accumulated this month, 58B becomes 2.
                            .Item("58B").Total = 5 - mANUAL.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes housing insurance 66 only when 56 is nonzero in this collection. It uses a capture,
    ''' or else the amount that brings the bimester's accumulated 66 up to PolizaSeguroInfonavit.
    ''' When 56 is 0, 66 is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUAL = mANUALES

                ' The insurance applies only when a housing-credit discount (56) exists in this
                ' settlement.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' All three captures being zero ends here, and since Cap1 is 0, Total
                            ' is 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Tops up the bimester to PolizaSeguroInfonavit. A policy of 300 with 100
                        ' accumulated gives 200.
                        If mANUAL.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUAL.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies a captured Cap1 into 99; otherwise 99 keeps its Total.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "Ausentismos"
    ''' <summary>
    ''' Computes payroll days DNOM. A captured DNOM or DVIG is used directly. PagoVigencia "SI"
    ''' takes worked days minus DVAC plus SEPD. The default mode subtracts vacation, paid leave and
    ''' eight absence kinds, and rebuilds DAUS along the way. DNOM is floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim DiasVacaiones, DiasOtrosAucentismos, DiasPagables As Double
        DiasVacaiones = 0
        DiasOtrosAucentismos = 0
        DiasPagables = 0
        Try
            mTRAB = mTRABAJADOR
            mCOL = mCONCEPTOS
            ' A captured DNOM overrides both DNOM and DVIG. A captured DVIG is copied into DNOM.
            If mCOL.Item("DNOM").Capturado = True Then
                ' A captured Cap1 becomes both DNOM and DVIG, so 10 gives 10 and 10.
                mCOL.Item("DNOM").Total = mCOL.Item("DNOM").Cap1
                mCOL.Item("DVIG").Total = mCOL.Item("DNOM").Cap1
            ElseIf mCOL.Item("DVIG").Capturado = True Then
                ' DNOM takes the current Total of DVIG, which c_DVIG_DiasTrabajadosFIN already set
                ' from its Cap1.
                mCOL.Item("DNOM").Total = mCOL.Item("DVIG").Total
            ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "SI" Then 'Pago de vigencia
                mCOL.Item("DNOM").Total = mTRAB.DiasTrabajados - mCOL.Item("DVAC").Total
                DiasPagables = mCOL.Item("DNOM").Total
                mCOL.Item("DNOM").Total = DiasPagables - (DiasVacaiones + DiasOtrosAucentismos) + mCOL.Item("SEPD").Total
            Else
                ' Default mode: worked days plus SEPD, minus DVAC and DIASC, minus the eight
                ' absence kinds. For example, 15 + 0 - (3 + 0) - 2 = 10.
                DiasPagables = mTRAB.DiasTrabajados + mCOL.Item("SEPD").Total
                DiasVacaiones = mCOL.Item("DVAC").Total + mCOL.Item("DIASC").Total
                ' These are the eight absence kinds. DPXP, DMAT and DDEF are not among them, so
                ' they do not reduce DNOM here.
                DiasOtrosAucentismos = mCOL.Item("DIASF").Total + mCOL.Item("DINCAP").Total + mCOL.Item("DIASM").Total + mCOL.Item("DIAST").Total + mCOL.Item("DIASO").Total + mCOL.Item("DIASP").Total + mCOL.Item("DIASR").Total + mCOL.Item("DIASS").Total
                mCOL.Item("DNOM").Total = DiasPagables - DiasVacaiones
                ' The first floor keeps vacation days from producing a negative value before
                ' absences are subtracted. The final floor below covers the absence subtraction.
                If mCOL.Item("DNOM").Total < 0 Then mCOL.Item("DNOM").Total = 0

                ' Each absence kind's Cap1 mirrors its Total, so the figures used for DNOM remain
                ' visible on the entry.
                mCOL.Item("DIASF").Cap1 = mCOL.Item("DIASF").Total
                mCOL.Item("DINCAP").Cap1 = mCOL.Item("DINCAP").Total
                mCOL.Item("DIASM").Cap1 = mCOL.Item("DIASM").Total
                mCOL.Item("DIAST").Cap1 = mCOL.Item("DIAST").Total
                mCOL.Item("DIASO").Cap1 = mCOL.Item("DIASO").Total
                mCOL.Item("DIASP").Cap1 = mCOL.Item("DIASP").Total
                mCOL.Item("DIASR").Cap1 = mCOL.Item("DIASR").Total
                mCOL.Item("DIASS").Cap1 = mCOL.Item("DIASS").Total
                ' DAUS is rebuilt here from the eight kinds. This replaces the value
                ' c_DAUS_DiasDeAusentismos set earlier in the sequence.
                mCOL.Item("DAUS").Cap1 = mCOL.Item("DINCAP").Cap1 + mCOL.Item("DIASM").Cap1 + mCOL.Item("DIAST").Cap1 + mCOL.Item("DIASF").Cap1 + mCOL.Item("DIASO").Cap1 + mCOL.Item("DIASP").Cap1 + mCOL.Item("DIASR").Cap1 + mCOL.Item("DIASS").Cap1
                mCOL.Item("DAUS").Total = mCOL.Item("DINCAP").Total + mCOL.Item("DIASM").Total + mCOL.Item("DIAST").Total + mCOL.Item("DIASF").Total + mCOL.Item("DIASO").Total + mCOL.Item("DIASP").Total + mCOL.Item("DIASR").Total + mCOL.Item("DIASS").Total
                mCOL.Item("DAUS").Total = mCOL.Item("DIASF").Total + mCOL.Item("DINCAP").Total + mCOL.Item("DIASM").Total + mCOL.Item("DIAST").Total + mCOL.Item("DIASO").Total + mCOL.Item("DIASP").Total + mCOL.Item("DIASR").Total + mCOL.Item("DIASS").Total
                ' 15 worked days with 3 vacation days give 12, and 2 absence days then bring DNOM
                ' to 10.
                mCOL.Item("DNOM").Total = mCOL.Item("DNOM").Total - mCOL.Item("DAUS").Total

            End If
            If mCOL.Item("DNOM").Total < 0 Then mCOL.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + mTRAB.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days DVIG as DiasTrabajados minus vacation-type days, with a 15-day rule for
    ''' Q categories, unless DVIG is captured. It reads DVAC, DIASC, DPXP, DMAT, DDEF and the
    ''' absence counts, so those must be computed first, as they are in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim DiasVacaciones As Double = 0
        Dim DiasOtrosAucentismos As Double = 0
        Try
            mTRAB = mTRABAJADOR
            Dim gPERIODO = mPERIODO
            Dim mCOL = mCONCEPTOS

            If mCOL.Item("DVIG").Capturado = True Then
                ' A captured Cap1 is used as is, skipping the 15-day rule and the floor.
                mCOL.Item("DVIG").Total = mCOL.Item("DVIG").Cap1
            Else
                ' Vacation, paid leave, DPXP, DMAT and DDEF days are taken out of the worked days.
                ' The other absences are only used for the 15-day rule below.
                DiasVacaciones = mCOL.Item("DVAC").Total + mCOL.Item("DIASC").Total + mCOL.Item("DPXP").Total + mCOL.Item("DMAT").Total + mCOL.Item("DDEF").Total
                DiasOtrosAucentismos = mCOL.Item("DIASF").Total + mCOL.Item("DIASO").Total + mCOL.Item("DIASP").Total + mCOL.Item("DIASR").Total + mCOL.Item("DIASS").Total
                ' 15 worked days with DVAC 2 and DIASC 1 give 12.
                mCOL.Item("DVIG").Total = mTRAB.DiasTrabajados - DiasVacaciones
                ' Categories starting with "Q", when PagoVigencia is "NO" and there are 15 or more
                ' other absence days, force DVIG to exactly 15.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(gPERIODO.Categoria, 1, 1) = "Q" And DiasOtrosAucentismos >= 15) Then
                    ' The forced 15 replaces the subtraction above, even when vacation days would
                    ' have given less.
                    mCOL.Item("DVIG").Total = 15
                End If
                ' Vacation days above the worked days floor DVIG at 0.
                If mCOL.Item("DVIG").Total < 0 Then mCOL.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRAB.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim gPERIODO = mPERIODO
            Dim FechaInicial, FechaFinal As Date
            Dim Dias As Integer = 0

            ' Unlike DIASM, DIAST and DIASF, this count runs regardless of PagoVigencia.
            If mCON.Item("DINCAP").Capturado = True Then
                mCON.Item("DINCAP").Total = mCON.Item("DINCAP").Cap1
            Else
                ' "A" uses the cut window and anything else uses the period dates. A last movement
                ' inside the window moves its start.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, the count starts there.
                ' A window of days 1 to 15 with a movement on day 8 counts days 8 to 15.
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                Dim dtAusentamos As DataTable = mTRAB.GetAusentismos()
                If dtAusentamos IsNot Nothing Then
                    ' DataTable.Select date literals use #MM/dd/yyyy# whatever the current
                    ' culture.
                    Dim sFilterAusentismos As String = "(fecha_ausentismo>=#" + Format(FechaInicial, "MM/dd/yyyy") + "#) AND " + _
                                                       "(fecha_ausentismo<=#" + Format(FechaFinal, "MM/dd/yyyy") + "#) AND " + _
                                                       "(tipo_ausentismo IN ('I'))"
                    Dias = dtAusentamos.Select(sFilterAusentismos).Length
                End If

                ' Unlike DIASM, DIAST and DIASF, Cap1 is not updated from the count here.
                mCON.Item("DINCAP").Total = Dias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts maternity incapacity days DIASM from gdtINCAPACIDADES rows classified M, only when
    ''' PagoVigencia is "NO". With "SI" and no capture, DIASM keeps its values.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim gPERIODO = mPERIODO
            Dim FechaInicial, FechaFinal As Date
            Dim Dias As Integer = 0

            If mCON.Item("DIASM").Capturado = True Then
                mCON.Item("DIASM").Total = mCON.Item("DIASM").Cap1
            ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If


                ' Rows are matched by worker key, by a FECHA window written as dd/MM/yyyy text,
                ' and by classification M.
                Dim sFilterIncapacidades As String = "(CLAVE_TRABAJADOR='" + mTRAB.Clave.Trim + "') and (FECHA>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (clasificacion ='M')"
                Dias = gdtINCAPACIDADES.Select(sFilterIncapacidades).Length

                'Nivelando al 10/08/21
                If mTRAB.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                ' Cap1 mirrors the count, as c_DNOM_DiasDeNominaFIN also does later.
                mCON.Item("DIASM").Cap1 = Dias

                mCON.Item("DIASM").Total = Dias

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as DIASM, but counts incapacity rows classified T and stores them in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim gPERIODO = mPERIODO
            Dim FechaInicial, FechaFinal As Date
            Dim Dias As Integer = 0

            If mCON.Item("DIAST").Capturado = True Then
                ' A captured Cap1 is used directly, whatever PagoVigencia holds.
                mCON.Item("DIAST").Total = mCON.Item("DIAST").Cap1
            ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If


                Dim sFilterIncapacidades As String = "(CLAVE_TRABAJADOR='" + mTRAB.Clave.Trim + "') and (FECHA>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaFinal, "dd/MM/yyyy") + "') and (clasificacion ='T')"
                Dias = gdtINCAPACIDADES.Select(sFilterIncapacidades).Length

                'Nivelando al 10/08/21
                If mTRAB.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                mCON.Item("DIAST").Cap1 = Dias

                mCON.Item("DIAST").Total = Dias

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absence days DIASF from gdtFALTAS rows for the worker, only when
    ''' PagoVigencia is "NO" and DIASF is not captured. Its window follows TipoCorteAusentismo
    ''' rather than TipoCorteIncapacidades.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim gPERIODO = mPERIODO
            Dim FechaInicial, FechaFinal As Date
            Dim Dias As Integer = 0

            If mCON.Item("DIASF").Capturado = True Then
                mCON.Item("DIASF").Total = mCON.Item("DIASF").Cap1
            ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" picks the cut window; any other value picks the period
                ' dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If


                ' No type filter is applied, so every faltas row for the worker in the window
                ' counts.
                Dim sFilterAusentismos As String = "(cve146='" + mTRAB.Clave.Trim + "') and (fha194>='" + Format(FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaFinal, "dd/MM/yyyy") + "')"
                ' Each gdtFALTAS row for the worker in the window counts as one day.
                Dias = gdtFALTAS.Select(sFilterAusentismos).Length

                'Nivelando al 10/08/21
                If mTRAB.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                mCON.Item("DIASF").Cap1 = Dias

                mCON.Item("DIASF").Total = Dias

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies another DVIG rule. A nonzero Cap1 or a capture is used as is. Otherwise DVIG is
    ''' worked days minus DVAC, limited to 15 for workers other than "SA" in a month-end period when
    ''' PagoConfianza is on. DVIG is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim mCOL = mCONCEPTOS

            ' A nonzero Cap1 is used even when not captured.
            If mCOL.Item("DVIG").Cap1 <> 0 Or mCOL.Item("DVIG").Capturado = True Then
                mCOL.Item("DVIG").Total = mCOL.Item("DVIG").Cap1
            Else
                If MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                    If mTRAB.TipoTrabajador.Trim <> "SA" And gPERIODO.IsMesFin = True Then
                        ' With PagoConfianza on, non-SA workers in a month-end period are capped
                        ' at 15 days. 16 worked with DVAC 2 gives 13.
                        If gPERIODO.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                            mCOL.Item("DVIG").Total = 15 - mCOL.Item("DVAC").Total
                        Else
                            mCOL.Item("DVIG").Total = mTRAB.DiasTrabajados - mCOL.Item("DVAC").Total
                        End If
                    Else
                        mCOL.Item("DVIG").Total = mTRAB.DiasTrabajados - mCOL.Item("DVAC").Total
                    End If
                Else
                    mCOL.Item("DVIG").Total = mTRAB.DiasTrabajados - mCOL.Item("DVAC").Total
                End If
            End If
            If mCOL.Item("DVIG").Total < 0 Then mCOL.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRAB.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts all absence rows of types F, I, O, P, R, S and PE in the period's cut window into
    ''' DAUS, then subtracts that count from DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCOL = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            ' A cut that ends in January gives month 0, which wraps to December of the previous
            ' year.
            Dim MesInicial = CInt(gPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim EjercicioInicial = CInt(gPERIODO.FechaCorteFinal.Year.ToString)
            If MesInicial <= 0 Then
                MesInicial = 12
                EjercicioInicial = EjercicioInicial - 1
            End If
            Dim FechaInicial As Date = "23/" & MesInicial & "/" & EjercicioInicial
            Dim FechaFinal As Date = "22/" + gPERIODO.FechaCorteFinal.Month.ToString + "/" + gPERIODO.FechaCorteFinal.Year.ToString
            Dim Dias As Integer

            Dim dtAusentimos As DataTable = mTRAB.GetAusentismos()
            If dtAusentimos IsNot Nothing Then
                ' Counts one day per ausentismo row in the cut window, including type 'PE'. If
                ' GetAusentismos returns Nothing, Dias stays 0.
                Dim sFilterAusentismos As String = "(fecha_ausentismo>=#" + Format(gPERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND " + _
                                                   "(fecha_ausentismo<=#" + Format(gPERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " + _
                                                   "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                ' Without a table, Dias keeps its default of 0, so DAUS becomes 0 and DVIG is
                ' unchanged.
                Dias = dtAusentimos.Select(sFilterAusentismos).Length
            End If
            mCOL.Item("DAUS").Total = 0
            ' The previous DAUS value is replaced, not added to.
            mCOL.Item("DAUS").Total = Dias
            ' Not idempotent: each call subtracts DAUS from DVIG again. DVIG is floored at zero.
            mCOL.Item("DVIG").Total -= mCOL.Item("DAUS").Total
            If mCOL.Item("DVIG").Total < 0 Then mCOL.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes net pay TOTA as PERC minus DEDU, rounded to whole units, and books the rounding
    ''' difference in REDO, which is then added to DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounds the net to whole units and books the difference in REDO. Adding REDO to
                ' DEDU keeps PERC - DEDU equal to the rounded TOTA. For example, 8000.40 gives
                ' TOTA 8000 and REDO 0.40, while 8000.60 gives 8001 and REDO -0.40.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round defaults to round-half-to-even, so 8000.5 gives 8000 and 8001.5 gives
                ' 8002.
                Dim vr_TOTA = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo = .Item("TOTA").Total - vr_TOTA
                ' Rounding the difference to cents removes floating-point residue, so 8000.40 -
                ' 8000 is stored as 0.40.
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = vr_TOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the indemnization exemption split to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ over
    ''' the whole collection.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Order is load-bearing: absence day counts first, then DVIG and DNOM, then the perceptions
    ''' that read those days, then the PERC, EXEN and PGR1 totals, then deductions and provisions,
    ''' and PERC and DEDU again at the end. Each method in this file catches its own exception and
    ''' shows a dialog, so a failing concept keeps its previous values and the sequence continues.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' Callers get results only through mCONCEPTOS. This Sub returns nothing and writes every
        ' figure into the shared entries.
        Try
            ' The absence counters run first because DVIG, DNOM and the absence pay concepts read
            ' their totals.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVAC must be ready before DVIG and DNOM subtract it.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG runs before DNOM, which copies a captured DVIG.
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Septimo day is computed only for weekly periods, after DNOM.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument is passed to the shared pay methods here and in p_42,
            ' fnAplicaPercepciones and fnAplicaSaldoSyDeducciones.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs after the base pay concepts. It adds taxable parts to PGR1 and sets
            ' EX10, EX17 and EX18.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' An exclusion inside p_19 ends only that method, and the sequence continues.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must run before 21. When 21 has no Cap1 and no Cap3 and is not captured, p_20A
            ' copies its day count into 21.Cap1 and marks 21 as captured.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Aguinaldo reads the year's accumulated EX30 from mANUALES to size its remaining
            ' exemption.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A, 32B and 33, which it follows.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is added to PGR1 here. p_41C, which runs after, may overwrite 40B.Total, but
            ' 40B's share already in PGR1 is not revised.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42 runs before 44, 44A and d_54B because all three read 42.Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 44 must run before 44A. 44 assigns EX44 and 44A adds to it, so reversing the order
            ' drops the worker part from EX44.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' p_44A runs right after p_44 so that EX44 holds the worker part before the company
            ' part is added.
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' 49Z runs before 49Y; neither reads the other's entry.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' fnAplicaPercepciones runs after all the named perceptions and before the first PERC,
            ' EXEN and PGR1 totals.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Totals run before deductions because ISR and the deductions read them. They are
            ' recomputed at the end.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' ISR runs after the totals above. AplicaPagoSubs comes from the settlement object.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'Nuevo 240222
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Called only when DVIG is positive. d_66, called later, reads 56 and depends on this
            ' order.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_66 uses the same DVIG test. With DVIG at 0, neither 56 nor 66 is recomputed, and
            ' both keep their earlier Totals.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions run after all deductions and before the final PERC and DEDU totals.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is recomputed after deductions and provisions, then DEDU, so the last two calls
            ' see the final totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Agregado modificado 03-03-2022
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Only exceptions that escape a called method reach this handler, and the remaining
            ' calls in the sequence are skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub
#End Region


End Class
