' Computes the amounts of a settlement run for one worker. Each method reads and writes code-keyed
' items in a shared concept collection: Total, Exento, Gravado and the Cap1/Cap2/Cap3 inputs. When
' an item is Capturado, most methods take the captured values; otherwise they derive the amount
' from the worker, period and settlement objects and the global gPARAMS02 parameters. Exempt parts
' are usually capped against a daily reference (UMA_Diario or SalarioMinimoDf) times a multiplier,
' and taxable remainders are often added into PGR1. ProcesarCalculoFiniquito calls the steps in a
' fixed order, because later steps read values that earlier ones wrote, such as DVIG, DVAC, 42,
' 45, EX10 and PGR1. Each method catches its own exceptions and shows a message box, so a failing
' step leaves its items as they were and the run goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_RENBERO_CV_fin
    Inherits CLS_RENBERO_CV
    Dim OPERACION As String


    ''' <summary>
    ''' Overtime for the settlement. Concept 10 is paid at double the hourly rate and 11 at triple;
    ''' 17 and 18 are paid at twice the full daily wage per captured unit. EX10, EX17 and EX18
    ''' receive the exempt part of each. Concepts 10, 17 and 18 draw on one exempt ceiling in that
    ''' order, so each later concept only gets what the earlier ones left.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only 10, 11 and EX10 are reset here; 17, 18, EX17 and EX18 keep any earlier
                    ' Total when their capture rules below assign nothing. EX10 must be zero
                    ' before the 17 and 18 checks, because both subtract it from the shared
                    ' ceiling.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0

                    'factor: 1 si son menos de 9 horas, 2 si son mas de 9 horas
                    Dim mfactorHrs As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                    ' The ceiling is recomputed per concept as reference × 5 × mfactorHrs.
                    ' mfactorHrs comes only from concept 10's Cap1 (under 9 gives 1, otherwise 2)
                    ' and is reused for 17 and 18. For example, a reference of 100 with Cap1 = 6
                    ' gives 500; with Cap1 = 10 it gives 1000.
                    Dim montoExento As Double

                    'se calculara para las 10s 

                    If .Item("10").Capturado Then
                        ' Cap1 is taken as hours only when Cap2 is zero: (SueldoDiario / 8) per
                        ' hour × 2 × hours. For example, 400 / 8 × 2 × 3 = 300. If both Cap1 and
                        ' Cap2 are set, or both are zero, neither branch runs and Total stays at
                        ' the 0 from the reset.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then

                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1

                        End If
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then

                            ' Cap1 zero and Cap2 non-zero means Cap2 is already the amount to pay.
                            .Item("10").Total = .Item("10").Cap2

                        End If

                        ' The reference is UMA_Diario when the concept is flagged Exento_UMA,
                        ' otherwise SalarioMinimoDf.
                        montoExento = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mfactorHrs

                        ' A worker earning at or under SalarioMinimoDf gets the whole amount
                        ' exempt, and nothing is added to PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ' Otherwise half the amount is exempt if that half fits under the ceiling,
                        ' and the other half is added to PGR1. For example, Total 300 against a
                        ' ceiling of 500 gives 150 exempt and 150 taxable.
                        ElseIf .Item("10").Total / 2 <= montoExento Then

                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else

                            ' The half is over the ceiling, so only the ceiling is exempt. For
                            ' example, Total 1200 against 500: 600 > 500, so 500 is exempt and 700
                            ' goes to PGR1.
                            .Item("EX10").Total = montoExento
                            .Item("PGR1").Total += (.Item("10").Total - montoExento)
                            .Item("10").Exento = montoExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        End If

                    End If

                    ' Triple-rate hours carry no exemption: the full amount is taxable and added
                    ' to PGR1. For example, 400 / 8 × 3 × 2 hours = 300.
                    If .Item("11").Capturado Then

                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    'Se calculara para las 17s
                    If .Item("17").Capturado Then
                        ' Same capture rules as concept 10, but a Cap1 unit here is a day:
                        ' SueldoDiario × 2 × Cap1, with no division by 8.
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then

                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then

                            .Item("17").Total = .Item("17").Cap2

                        End If

                        ' Same ceiling formula as concept 10, but with concept 17's own Exento_UMA
                        ' flag. mfactorHrs is still taken from concept 10.
                        montoExento = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mfactorHrs

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        ' The half of 17 is checked together with what EX10 already used. For
                        ' example, ceiling 500 with EX10 = 150 and Total 600 gives 300 + 150 = 450
                        ' ≤ 500, so 300 is exempt.
                        ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= montoExento Then

                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else

                            ' Only the part of the ceiling left after EX10 is exempt. For example,
                            ' ceiling 500, EX10 = 150 and Total 800 give 350 exempt, and 450 is
                            ' added to PGR1.
                            .Item("EX17").Total = montoExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = montoExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                        End If

                    End If

                    'Se calculara para las 18s
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then

                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                        End If
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then

                            .Item("18").Total = .Item("18").Cap2

                        End If

                        montoExento = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mfactorHrs

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        ' Concept 18 counts both EX10 and EX17 against the same ceiling.
                        ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= montoExento Then

                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else

                            ' The exempt part is what remains of the ceiling after EX10 and EX17.
                            ' The rest of 18 is taxable and goes to PGR1.
                            .Item("EX18").Total = montoExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = montoExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            ' On error the method shows the message and returns its default value of 0; items
            ' already written keep their values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium, concept 19. Total = Sundays × SueldoDiario × gPARAMS02.PrimaDominical. The
    ''' exempt part is capped at one reference daily value per Sunday and written to EX19; any
    ''' excess is added to PGR1. Cap2 takes precedence over Cap1. Only the Cap1 path applies the
    ''' exclusions by worker type, department, position and Sunday rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Dim PrimaDomingoExento As Double
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' The block runs when there is any input at all, either a non-zero Cap1 or
                    ' Cap2, or the Capturado flag.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then

                            ' Cap2 is the number of Sundays. For example, 2 × 400 × 0.25 = 200.
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            PrimaDomingoExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The ceiling scales with the Sunday count. With reference 100 and
                            ' Cap2 = 2 it is 200; a Total of 200 is not greater than that, so the
                            ' else branch makes it fully exempt.
                            If .Item("19").Total > PrimaDomingoExento * .Item("19").Cap2 Then

                                .Item("EX19").Total = PrimaDomingoExento * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (PrimaDomingoExento * .Item("19").Cap2)
                                .Item("19").Exento = PrimaDomingoExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else

                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr gives a non-zero position when the trimmed worker value
                            ' appears anywhere inside the parameter string, so the lists are
                            ' matched by substring. A blank worker value also matches, whenever
                            ' the parameter string is non-empty.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then

                                ' An excluded worker only has Capturado cleared here; the Total of
                                ' 19 is not touched.
                                .Item("19").Capturado = False

                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then

                                .Item("19").Capturado = False

                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then

                                .Item("19").Capturado = False

                            ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then

                                ' A worker whose first or second rest day is "DOMINGO" gets no
                                ' premium on this path.
                                .Item("19").Capturado = False

                            Else

                                ' Same formula and cap as the Cap2 path, with Cap1 as the Sunday
                                ' count.
                                .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                                PrimaDomingoExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                If .Item("19").Total > PrimaDomingoExento * .Item("19").Cap1 Then

                                    .Item("EX19").Total = PrimaDomingoExento * .Item("19").Cap1
                                    .Item("PGR1").Total += .Item("19").Total - (PrimaDomingoExento * .Item("19").Cap1)
                                    .Item("19").Exento = PrimaDomingoExento * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                Else

                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            End If

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try


    End Function

    'conceptos 20A de Propocional y 20AA
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        ' Proportional vacation pay, concept 20A, fully taxable. Captured values are used as they
        ' are. Otherwise the days are prorated from the current service year, or for settlement
        ' key F09 they come from a table looked up by whole years of service. The day count is
        ' then copied to DVAC and, when 21 is still open, to 21's Cap1, which feeds the vacation
        ' premium step.
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    If .Item("20A").Capturado Then

                        If .Item("20A").Cap1 <> 0 Then

                            ' Cap1 is taken as days and priced at the daily wage. When Cap1 is
                            ' zero, Cap2 is used as an amount.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                        Else

                            .Item("20A").Total = .Item("20A").Cap2

                        End If
                        ' The whole captured amount is taxable and is added to PGR1.
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            ' Clearing 21 here lets the block at the end of this method copy the
                            ' newly computed days into it.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            Dim cnt As Integer = 0

                            Dim FechaInicioAnio As Date

                            ' The service year starts at the anniversary date returned for
                            ' FechaIngreso.
                            FechaInicioAnio = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            ' If that anniversary lies after FechaBaja, it is moved back one year,
                            ' so the counted span starts on or before the leave date.
                            If mFINIQUITO.FechaBaja < FechaInicioAnio Then FechaInicioAnio = DateAdd(DateInterval.Year, -1, FechaInicioAnio)


                            ' The count is inclusive: a leave on the start date itself counts as 1
                            ' day.
                            Dim dias As Integer = DateDiff(DateInterval.Day, FechaInicioAnio, mFINIQUITO.FechaBaja) + 1
                            Dim factor As Double = 0.0
                            Dim CalculoVac As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            ' cnt is 0, so factor starts at 0 and holds only the prorated days.
                            factor = cnt
                            ' Days = PrestacionVacaciones / 365 × days in the service year. For
                            ' example, 12 / 365 × 146 = 4.8 days, which at 400 a day is 1920.
                            factor += CalculoVac * dias
                            Dim CantVacaciones As Double = (factor * mTRABAJADOR.SueldoDiario)
                            Dim CantPVac As Double = .Item("20A").Total * mTRABAJADOR.PrestacionPrimaVacacional / 100

                            .Item("20A").Cap1 = factor
                            .Item("20A").Total = CantVacaciones
                            ' On this path the amount goes to PGR1 as taxable. The F09 path below
                            ' does not add to PGR1.
                            .Item("PGR1").Total += CantVacaciones
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            ' For F09, service is counted from FechaIngreso to FechaBaja
                            ' inclusive, then turned into whole years.
                            Dim dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Integer division drops the fraction. For example, 550 days is 1.507
                            ' and becomes 1 year, and 182 days is 0.499 and becomes 0, which the
                            ' next lines raise to 1.
                            dias = dias \ 365
                            dias = Convert.ToInt32(Decimal.Truncate(dias))
                            ' Service under one year is raised to 1, so the table lookup always
                            ' receives at least 1 year.
                            dias = IIf(dias <= 0, 1, dias)
                            Dim cntVacaciones As Double = 0
                            ' The table is looked up by company, the fixed keys "SAE" and "SA",
                            ' and the years of service. Only the first row is read; a table with
                            ' no rows makes Rows(0) throw, and the Catch reports it, leaving 20A
                            ' as it was.
                            Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                            If dt IsNot Nothing Then

                                Dim r As DataRow = dt.Rows(0)

                                ' A null VACACIONES_DIF counts as 0 days, so 20A becomes 0.
                                cntVacaciones = IIf(Not IsDBNull(r("VACACIONES_DIF")), r("VACACIONES_DIF"), 0)

                            End If
                            .Item("20A").Cap1 = cntVacaciones
                            .Item("20A").Total = cntVacaciones * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If

                    End If
                    ' DVAC is overwritten with 20A's days. p_45A_ComplementoVales_FIN_ later adds
                    ' DVAC into its day count.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                    'se pasan los dias de vacaciones proporcionales al concepto 21

                    If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True

                        End If


                    End If


                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function


    ''' <summary>
    ''' Vacation balance payout, concept 20B. The balance in days comes from the captured Cap1, or
    ''' from the global vacation balances table when the settlement's PagaVac is "SI". The amount is
    ''' Saldo × SueldoDiario, fully taxable, and is not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            With mTRABAJADOR
                With mFINIQUITO
                    ' Saldo is an Integer, so a captured fractional Cap1 is rounded on assignment
                    ' using banker's rounding: 2.5 becomes 2 and 3.5 becomes 4.
                    Dim Saldo As Integer = 0
                    Dim Prestacion As Integer = 0
                    Dim Duracion As Integer = 0

                    Try
                        Dim oRowVac As DataRow()


                        If mCONCEPTOS.Item("20B").Capturado = True Then

                            Saldo = mCONCEPTOS.Item("20B").Cap1

                        Else

                            ' Inside the innermost With, .PagaVac and .ClaveTrabajador are read
                            ' from mFINIQUITO, not from the worker.
                            If .PagaVac = "SI" Then

                                ' Single quotes in the key are doubled so the DataTable.Select
                                ' expression stays valid. Only the first matching row is used.
                                oRowVac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(.ClaveTrabajador, "'", "''") & "'")

                                If oRowVac.Length > 0 Then

                                    ' The row values are converted to Integer. A null SALDO,
                                    ' PRESTACION or DURACION throws, and the Catch reports it.
                                    Saldo = oRowVac(0)("SALDO")
                                    Prestacion = oRowVac(0)("PRESTACION")
                                    Duracion = oRowVac(0)("DURACION")

                                    mCONCEPTOS.Item("20B").Cap1 = Saldo
                                    mCONCEPTOS.Item("20B").Cap2 = Prestacion
                                    mCONCEPTOS.Item("20B").Cap3 = Duracion

                                End If

                            End If

                        End If


                        ' All three caps are rewritten from the locals. In the captured case Cap2
                        ' and Cap3 become 0, because Prestacion and Duracion were never read on
                        ' that path.
                        mCONCEPTOS.Item("20B").Cap1 = Saldo
                        mCONCEPTOS.Item("20B").Cap2 = Prestacion
                        mCONCEPTOS.Item("20B").Cap3 = Duracion

                        mCONCEPTOS.Item("20B").Total = Saldo * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20B").Exento = 0
                        mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total

                    Catch ex As Exception
                        MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
                    End Try
                End With
            End With
        End With


    End Function

    ''' <summary>
    ''' Chooses how to compute the vacation premium, concept 21. The captured routine runs when 21
    ''' is Capturado or has a Cap3, which includes the case where p_20A_VacacionesProporcion copied
    ''' its days into 21. Otherwise the proportional routine runs. The locals are only aliases of
    ''' the same objects passed in.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                Dim m_trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim m_pse As CLS_PERIODO = mPERIODO
                Dim m_conp As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(m_trab, m_pse, mCONCEPTOS, m_conp)

                Else


                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(m_trab, m_pse, mCONCEPTOS, m_conp)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus, concept 30, with its exempt part in EX30. The days come from a capture, from
    ''' a proration over the calendar year of the leave, or for settlement key F09 from a table
    ''' keyed by years of service. The exempt limit is 30 reference days minus what EX30 already
    ''' accumulated this year, floored at 0.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("30").Capturado Then
                        ' When captured, Cap1 and then Cap2 are used as amounts, not as days.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1


                        ElseIf .Item("30").Cap2 <> 0 Then

                            .Item("30").Total = .Item("30").Cap2

                        Else
                            .Item("30").Total = 0

                        End If

                    Else

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then


                            Dim Inicio As Date
                            ' January 1 of the year of FechaBaja. "01/01" reads
                            ' the same whether the culture puts the day or the month first.
                            Inicio = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                            ' Someone who joined during that year has the count start at
                            ' FechaIngreso instead of January 1.
                            If mFINIQUITO.FechaIngreso >= Inicio Then Inicio = mFINIQUITO.FechaIngreso

                            ' With no absences table, CntPermisos stays 0 and no days are
                            ' deducted.
                            Dim ds_aus As DataTable = mTRABAJADOR.GetAusentismos
                            Dim cnt As Integer
                            Dim filtro As String
                            Dim CntPermisos As Integer

                            If ds_aus IsNot Nothing Then
                                ' Absences of types F, P, X and S between the start and FechaBaja
                                ' are counted. The dates are written as #MM/dd/yyyy# literals for
                                ' the DataTable expression, and each matching row counts as one
                                ' day.
                                filtro = "(fecha_ausentismo>=#" & Format(Inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                'SE DESCUENTAN LOS DIAS DE FALTA
                                CntPermisos = ds_aus.Select(filtro).Length
                            End If

                            ' Inclusive day count minus absences. For example, January 1 to March
                            ' 31 in a non-leap year is 90 days; with 2 absences that leaves 88.
                            cnt = DateDiff(DateInterval.Day, Inicio, mFINIQUITO.FechaBaja) + 1 - CntPermisos
                            Dim factor As Double = 0.0
                            Dim CalculoVac As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                            ' Bonus days = PrestacionAguinaldo / 365 × days. For example, 15 / 365
                            ' × 88 ≈ 3.616 days, which at 400 a day is about 1446.6.
                            factor = CalculoVac * cnt

                            Dim Aguinaldo As Double = (factor * mTRABAJADOR.SueldoDiario)

                            .Item("30").Cap1 = (CalculoVac * cnt)
                            .Item("30").Total = Aguinaldo

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            Dim dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Same year count as in p_20A: integer division drops the fraction.
                            ' Anything under one year ends up as 1.
                            dias = dias \ 365
                            dias = Convert.ToInt32(Decimal.Truncate(dias))
                            dias = IIf(dias <= 0, 1, dias)
                            ' cntAguinaldo is an Integer, so a fractional AGUINALDO_DIF value is
                            ' rounded to a whole number of days.
                            Dim cntAguinaldo As Integer = 0
                            Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)

                            If dt IsNot Nothing Then

                                Dim r As DataRow = dt.Rows(0)

                                ' A null AGUINALDO_DIF gives 0 days and a Total of 0.
                                cntAguinaldo = IIf(Not IsDBNull(r("AGUINALDO_DIF")), r("AGUINALDO_DIF"), 0)

                            End If

                            .Item("30").Cap1 = cntAguinaldo
                            .Item("30").Total = cntAguinaldo * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                    Dim CalcAguinaldoExento As Double = 0.0

                    ' The yearly exempt limit is 30 reference days. For example, 100 × 30 = 3000;
                    ' with 1000 already accumulated in EX30 this year, 2000 is left.
                    CalcAguinaldoExento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                    CalcAguinaldoExento -= mANUALES.Item("EX30").AcumuladoAnual

                    CalcAguinaldoExento = IIf(CalcAguinaldoExento < 0, 0, CalcAguinaldoExento)

                    ' If the Total reaches the remaining limit, only the limit is exempt. For
                    ' example, with 2000 left, a Total of 2500 gives 2000 exempt and 500 taxable.
                    ' This method does not add the taxable part to PGR1.
                    If .Item("30").Total >= CalcAguinaldoExento And CalcAguinaldoExento > 0 Then

                        .Item("EX30").Total = CalcAguinaldoExento
                        .Item("30").Exento = CalcAguinaldoExento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total < CalcAguinaldoExento And CalcAguinaldoExento > 0 Then

                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ElseIf CalcAguinaldoExento = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    End If


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Severance amount, concept 32. Settlement key F05 always uses the computed path, with Cap3 as
    ''' the daily rate. Other keys use a captured amount when there is one. Otherwise the first
    ''' non-zero settlement field is used, in this order: AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias, AntiguedadDias. Cap1 records the days and Total the amount.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        Try


            With mCONCEPTOS("32")
                ' The key is compared without Trim here, unlike p_20A and p_30.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    'se selecciona el monto a calcular en la seleccion de concepto, sin importar el inciso en el F03 (Sueldo, sal min, salario min dista, UMA)
                    If .Cap1 <> 0 Then

                        ' Captured Cap1 is days at the daily wage. Cap2 or Cap3 are used as direct
                        ' amounts. With nothing captured, the Total is 0.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If

                Else

                    'se calcula la indeminazcion ya que no fue capturada la misma
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        'se selecciona  la indeminzacion ya calculada, en el F03 se captura por monto, meses  dias
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            'se captura por monto

                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            ' A given amount is also turned back into days by dividing by the
                            ' daily wage.
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            'se captura por meses

                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            ' Months count as 30 days each. For example, 3 months at 400 a day
                            ' gives Cap1 = 90 and Total = 36000.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            'se captura por dias
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            'se captura por dias

                            .Cap1 = mFINIQUITO.AntiguedadDias
                            ' If all four settlement fields are zero, no branch runs and 32 keeps
                            ' its previous values.
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If

                    ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then

                        ' For F05 the same source order applies, but Cap3 stands in for the daily
                        ' wage. For example, 3 months with Cap3 = 500 gives 45000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            'se captura por monto

                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            'se captura por meses

                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            'se captura por dias
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            'se captura por dias
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Severance of twenty days per year, concept 32A, fully taxable. The years come from the
    ''' captured Cap1 or from AntiguedadDias / 365. A computed value whose fraction is 0.49 or more
    ''' is rounded up to the next whole year; otherwise the fraction is kept. The days are
    ''' recomputed for settlement key F03 or for a worker with at least 15 in Antiguedad; that
    ''' overrides any captured Total.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                Dim MontoExento As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim factor As Double

                If mCONCEPTOS.Item("32A").Capturado Then

                    factor = mCONCEPTOS.Item("32A").Cap1
                    ' When captured, Cap1 is the factor and Cap2 the amount. The amount only
                    ' stands if neither condition below recomputes it.
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    factor = mFINIQUITO.AntiguedadDias
                    factor = factor / 365

                    ' For example, 2010 days is 5.507 years, which rounds up to 6. 2000 days is
                    ' 5.479 years and stays 5.479.
                    If factor - Decimal.Truncate(factor) >= 0.49 Then

                        factor = Decimal.Add(Decimal.Truncate(factor), 1)

                    Else

                        factor = mFINIQUITO.AntiguedadDias / 365

                    End If

                End If


                ' A zero or negative factor leaves the Total as it is.
                If factor > 0 Then

                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        ' Days = factor × Antiguedad × 365, priced at the daily wage. For example,
                        ' a factor of 2 with Antiguedad 1 gives 730 days.
                        .Item("32A").Cap1 = factor * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                    ' This test uses the worker's Antiguedad, so it also applies under keys other
                    ' than F03, repeating the same formula.
                    If (mTRABAJADOR.Antiguedad >= 15) Then

                        .Item("32A").Cap1 = factor * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario

                    End If


                End If

                ' Exempt is always reset to 0 here, so the whole Total ends up taxable.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            Catch ex As Exception
                MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)

            End Try
        End With

    End Function

    'Concepto No. 32B GRATIFICACIÓN X RETIRO FIN UMA
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 32B only takes a captured Cap1 as the amount. Without a capture, 32B is left as
        ' it was.
        With mCONCEPTOS
            Try
                If mCONCEPTOS.Item("32B").Capturado Then

                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                End If

            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)

            End Try
        End With
    End Function

    ''' <summary>
    ''' Seniority premium, concept 33. The daily base is the wage, capped at twice the reference
    ''' value. When captured, Cap1 is taken as days or Cap2 as an amount. Otherwise, for settlement
    ''' key F03 or a worker with at least 15 in Antiguedad, Total = base × PrimaAntiguedad × rounded
    ''' years of mFINIQUITO.Antiguedad. Exento and Gravado are not set in this method.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            Dim mtoExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' For example, a reference of 100 caps the base at 200. A wage of 400 is
                    ' priced at 200, and a wage of 150 at 150.
                    If (mTRABAJADOR.SueldoDiario > (mtoExento * 2)) Then

                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mtoExento * 2)

                    Else

                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario

                    End If


                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then

                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2

                Else

                    mCONCEPTOS.Item("33").Total = 0

                End If


            Else

                Dim factor As Double

                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    factor = mFINIQUITO.Antiguedad

                    ' Unlike 32A, the fraction is dropped when it is below 0.49. For example, 7.6
                    ' years becomes 8 and 7.3 becomes 7.
                    If factor - Decimal.Truncate(factor) >= 0.49 Then

                        factor = Decimal.Add(Decimal.Truncate(factor), 1)


                    Else

                        factor = Decimal.Truncate(factor)


                    End If


                    If (mTRABAJADOR.SueldoDiario > (mtoExento * 2)) Then

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Cap1 stores PrimaAntiguedad, not the total days. For example, 200 × 12 ×
                        ' 8 = 19200.
                        mCONCEPTOS.Item("33").Total = ((mtoExento * 2) * mFINIQUITO.PrimaAntiguedad * factor)

                    Else

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * factor

                    End If

                End If

                ' The test reads mTRABAJADOR.Antiguedad, but the factor is taken from
                ' mFINIQUITO.Antiguedad. With key F03 and 15 or more, the same result is written
                ' twice.
                If (mTRABAJADOR.Antiguedad >= 15) Then

                    factor = mFINIQUITO.Antiguedad

                    If factor - Decimal.Truncate(factor) >= 0.49 Then

                        factor = Decimal.Add(Decimal.Truncate(factor), 1)


                    Else

                        factor = Decimal.Truncate(factor)


                    End If


                    If (mTRABAJADOR.SueldoDiario > (mtoExento * 2)) Then

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mtoExento * 2) * mFINIQUITO.PrimaAntiguedad * factor)

                    Else

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * factor

                    End If

                End If


            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Punctuality bonus, concept 40B. A captured Cap1 becomes the Total. Whatever Total 40B then
    ''' holds is added to PGR1 and marked fully taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after
    ''' this in the pipeline and rewrites 40B, so its value is not added to PGR1 here.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                              mPERIODO As CLS_PERIODO, _
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              mSALDOS As CLS_SALDOS_COLLECTION, _
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try

            With mCONCEPTOS

                ' Without a capture, the Total from earlier steps is kept and still added below.
                If .Item("40B").Capturado Then

                    .Item("40B").Total = .Item("40B").Cap1

                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus, concept 41A, fully taxable and added to PGR1. A captured Cap2 amount wins
    ''' over Cap1, and the result is also copied to 53E.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                       mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       mSALDOS As CLS_SALDOS_COLLECTION, _
                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then

                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2

                    Else

                        .Item("41A").Total = .Item("41A").Cap1

                    End If

                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento



            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus, concept 41C. When captured, Cap1 is days at the daily wage, and the result
    ''' also replaces 40B's Total and makes it fully taxable. 41C itself is then added to PGR1 as
    ''' taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                        mPERIODO As CLS_PERIODO, _
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        mSALDOS As CLS_SALDOS_COLLECTION, _
                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = (.Item("41C").Cap1 * mTRABAJADOR.SueldoDiario)
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                    End If
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employee savings fund payout, concept 44, fully exempt. The amount is the first non-zero
    ''' captured cap, or else balance 54 plus this run's contribution in 42. EX44 is assigned here,
    ''' while p_44A adds onto it, so this method has to run before p_44A.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS
                With .Item("44")
                    If .Capturado Then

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
                        mCONCEPTOS.Item("EX44").Total = .Exento
                    Else

                        ' Without a balance 54 entry, 44 keeps its prior Total and Exento, and 42
                        ' is added onto those.
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = mSALDOS.Item("54").Saldo

                        End If

                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("EX44").Total = .Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Employer savings fund payout, concept 44A. It uses the same rules as p_44 with balance 54A,
    ''' and also adds 42's Total. EX44 is accumulated with +=, so p_44 must have set it first.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS
                With .Item("44A")
                    If .Capturado Then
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
                        mCONCEPTOS.Item("EX44").Total += .Exento

                    Else

                        If mSALDOS.Item("54A") IsNot Nothing Then

                            .Total = mSALDOS.Item("54A").Saldo
                            .Exento = mSALDOS.Item("54A").Saldo

                        End If

                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("EX44").Total += .Exento

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Grocery vouchers, concept 45, mirrored into 49 and EX49. The day count comes from DNOM, or
    ''' from DVIG when DNOM is zero, plus SEPD and DPEND. The exempt limit is one reference daily
    ''' value per day. A captured Cap1 is paid and treated as fully exempt; otherwise the amount is
    ''' wage × days × a voucher rate chosen by worker type.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                               mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               mSALDOS As CLS_SALDOS_COLLECTION, _
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim ExentoVales As Double
        Dim CtdDias As Integer

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'UBICAMOS EN EL KARDEX LA INFORMACIÓN DEL TRABAJADOR QUE SE NECESITE
                        Dim m_t = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim m_v = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        ' If DVIG and DNOM are both zero, CtdDias stays 0 before SEPD and DPEND
                        ' are added. CtdDias is an Integer, so fractional day totals are rounded.
                        If (.Item("DVIG").Total <> 0) And .Item("DNOM").Total = 0 Then
                            CtdDias = .Item("DVIG").Total

                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then

                            CtdDias = .Item("DNOM").Total

                        ElseIf (.Item("DVIG").Total <> 0) And (.Item("DNOM").Total <> 0) Then

                            CtdDias = .Item("DNOM").Total

                        End If

                        CtdDias += .Item("SEPD").Total + .Item("DPEND").Total

                        ExentoVales = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        ' Multiplying by 30 and dividing by 30 cancels out, so the limit is simply
                        ' reference × days. For example, 100 × 15 = 1500.
                        ExentoVales = CDbl(ExentoVales / 30) * CtdDias

                        Dim ValesDespensa As Double = 0
                        .Item("45").Total = ValesDespensa

                        'REVISAMOS SI EL TRABAJADOR TIENE UN EXCEPCIÓN PARA EL PAGO DE VALES
                        If .Item("45").Capturado Then
                            ValesDespensa = .Item("45").Cap1

                            .Item("45").Total = ValesDespensa
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ValesDespensa
                            .Item("49").Exento = ValesDespensa
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                        Else

                            Dim ValeDiario As Double
                            ' Worker types starting with "S" use ValesDespensaSp; all others use
                            ' ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                ValeDiario = gPARAMS02.ValesDespensaSp
                            Else
                                ValeDiario = gPARAMS02.ValesDespensaCp
                            End If

                            ' For example, 400 × 15 days × a rate of 0.1 = 600. That is under the
                            ' 1500 limit, so all of it is exempt.
                            ValesDespensa = mTRABAJADOR.SueldoDiario * CtdDias * ValeDiario
                            .Item("45").Total = ValesDespensa

                            Dim Exento As Double = IIf(.Item("45").Total <= ExentoVales, .Item("45").Total, ExentoVales)

                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = Exento
                            .Item("49").Exento = Exento
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Voucher complement, concept 45A, fully taxable and added to PGR1. The Total is reset first.
    ''' A captured Cap2 amount is paid with no cap. Otherwise only company "003" gets Cap1 prorated
    ''' over worked days and capped at 30 reference days, so other companies end with 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 mSALDOS As CLS_SALDOS_COLLECTION, _
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try

            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            .Item("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()

                            Dim diasmes As Double = Date.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))

                            ' Days = DVIG + DVAC + SEPD + DPEND - DAUS + DIASO from this run. DVAC
                            ' holds what p_20A_VacacionesProporcion wrote.
                            Dim dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            dias -= .Item("DAUS").Total
                            dias += .Item("DIASO").Total

                            Dim diasANu As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            diasANu -= mANUALES.Item("DAUS").AcumuladoMensual
                            diasANu += mANUALES.Item("DIASO").AcumuladoMensual

                            Dim ExentoVales As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                            ' The cap is 30 reference days rounded to a whole amount. For example,
                            ' 103.74 × 30 = 3112.2, which rounds to 3112.
                            ExentoVales = Math.Round(ExentoVales, 0)

                            If .Item("45A").Capturado Then
                                If .Item("45A").Cap2 <> 0 Then

                                    .Item("45A").Total = .Item("45A").Cap2
                                Else

                                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            ' Category "C" prorates Cap1 over 30 days; other
                                            ' categories prorate over the actual length of the
                                            ' period's starting month. For example, 1000 / 31 × 15
                                            ' ≈ 483.87.
                                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * dias
                                        Else
                                            .Item("45A").Total = (.Item("45A").Cap1 / diasmes) * dias
                                        End If
                                    End If

                                    If .Item("45A").Total > ExentoVales Then
                                        .Item("45A").Total = ExentoVales
                                    End If

                                End If
                            End If
                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund payout, concept 49Y. It uses the first non-zero captured cap, or else the
    ''' worker's balance 64 when that entry exists. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Try
            With mCONCEPTOS
                With .Item("49Y")
                    If .Capturado Then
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

                            .Total = mSALDOS.Item("64").Saldo

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Savings interest payout, concept 49Z. Only a capture sets it, using the first non-zero cap;
    ''' without one, 49Z is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try


            With mCONCEPTOS
                With .Item("49Z")
                    If .Capturado Then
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Income tax for the settlement is delegated entirely to CalculaISRFiniquitoIncisoC.
    ''' AplicaPagoSubs is passed through; the pipeline takes it from the settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Voucher deduction, concept 53. It uses a captured Cap1, or else mirrors 45's Total, with a
    ''' negative value floored at 0. This relies on p_45_ValesDespensa_FIN having run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then

                    .Item("53").Total = .Item("53").Cap1

                Else

                    If .Item("45").Total < 0 Then

                        .Item("53").Total = 0

                    Else

                        .Item("53").Total = .Item("45").Total

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund refund, concept 54B. It uses the first non-zero captured cap, or else balances
    ''' 54 and 54A plus twice 42's Total, minus 54B already accumulated this year. For example, 5000
    ''' + 5000 + 2 × 200 - 1000 = 9400. Only the existence of the 54 entry is checked.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Try
            Dim descAcumAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
                With .Item("54B")

                    If .Capturado Then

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

                        If mSALDOS.Item("54") IsNot Nothing Then

                            .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - descAcumAnual

                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Union dues, concept 58. The Total is reset to 0, then taken from a captured Cap1, or
    ''' computed only when DVIG is non-zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    Dim Cuota As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS.Item("58").Total = 0

                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

                    Else

                        'si labora y su categoria al cobro es sindicalizada AND la compañia esta abierta AND existe cuota monto 
                        If (mCONCEPTOS.Item("DVIG").Total <> 0) Then

                            ' And binds tighter than Or. The flat CuotaSindicalMonto is charged
                            ' when the category is "S" with a non-zero amount and the company is
                            ' outside the listed keys, or, regardless of category and amount, when
                            ' the company is "005" and the branch is not "005".
                            If (.CategoriaFactor.Trim = "S") And gPARAMS02.CuotaSindicalMonto <> 0 And _
                                (.ClaveCompania.Trim <> "001" And _
                                 .ClaveCompania.Trim <> "002" And _
                                 .ClaveCompania.Trim <> "003" And _
                                 .ClaveCompania.Trim <> "004" And _
                                 .ClaveCompania.Trim <> "006" And _
                                 .ClaveCompania.Trim <> "012" And _
                                 .ClaveCompania.Trim <> "009") Or _
                                 .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005" Then

                                mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto)


                            ElseIf .CategoriaFactor.Trim = "S" Then

                                If .ClaveCompania.Trim = "003" Then

                                    ' Company "003" charges 3% of the daily wage per payroll day.
                                    ' For example, 400 × 0.03 × 15 = 180.
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total

                                End If

                                If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then

                                    ' Company "009" charges twice the flat amount minus what 58A
                                    ' accumulated this month, and only when DNOM is positive.
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58A").AcumuladoMensual

                                End If
                            End If

                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies "009" and "012", category "S", with at least one
    ''' payroll day. It uses a captured Cap1, or else tops this month's accumulated 58A up to 69.
    ''' For example, 40 already taken gives 29; at 69 or more, the Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                                If mCONCEPTOS.Item("58A").Capturado Then

                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1

                                Else

                                    If mANUALES.Item("58A").AcumuladoMensual < 69 Then

                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual

                                    End If

                                End If

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Concept 58B uses the same rules as 58A with a monthly top-up of 5. For example, 2 already
    ''' taken gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                                If mCONCEPTOS.Item("58B").Capturado Then

                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1

                                Else

                                    If mANUALES.Item("58B").AcumuladoMensual < 5 Then

                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual

                                    End If

                                End If

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Housing insurance, concept 66, applies only when the housing credit deduction 56 is non-zero
    ''' in this run; otherwise it is 0. A capture uses the first non-zero cap. Otherwise the amount
    ''' tops the bimonthly accumulated 66 up to PolizaSeguroInfonavit, and is 0 once that is
    ''' reached. For example, a parameter of 15 with 10 accumulated gives 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mANUALES
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then

                        If .Item("66").Capturado Then

                            If .Item("66").Cap1 <> 0 Then

                                .Item("66").Total = .Item("66").Cap1

                            ElseIf .Item("66").Cap2 <> 0 Then

                                .Item("66").Total = .Item("66").Cap2

                            ElseIf .Item("66").Cap3 <> 0 Then

                                .Item("66").Total = .Item("66").Cap3

                            Else

                                ' Reaching this branch means all three caps are zero, so the Total
                                ' becomes 0.
                                .Item("66").Total = .Item("66").Cap1

                            End If

                        Else

                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                'factor de poliza de seguro segun la ultima referencia manifestada (PARAMS02)
                                'la poliza se calcula por bimestre 
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                            Else

                                .Item("66").Total = 0

                            End If

                        End If


                    Else

                        .Item("66").Total = 0

                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Concept 99 takes a captured Cap1 as the deduction; without a capture it is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                'Nota: El préstamo especial se integra en el saldo. Para utilizarlo basta con capturarlo en kardex.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts incapacity days, DINCAP. A captured Cap1 is used as is. Otherwise each absence row of
    ''' type "I" inside the window counts as one day. The window is the cut-off dates when
    ''' TipoCorteIncapacidades is "A", or else the period dates. A last movement date inside the
    ''' window moves its start forward.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Dim Inicio As Date
                    Dim Corte As Date
                    Dim ds_aus As DataTable
                    Dim filtro As String
                    Dim cnt As Integer = 0

                    Try

                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            'con esto podemos filtrar los dias de permiso que corresponden al corte del mes
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Corte = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Corte = mPERIODO.FechaFinal
                            End If

                            ' For example, with a window of 1 to 15 and a last movement on the
                            ' 8th, only absences from the 8th to the 15th are counted.
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Corte Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ds_aus = mTRABAJADOR.GetAusentismos

                            If ds_aus IsNot Nothing Then
                                filtro = "(fecha_ausentismo>=#" & Format(Inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Corte, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                cnt = ds_aus.Select(filtro).Length
                            End If

                            .Item("DINCAP").Total = cnt
                        End If

                    Catch ex As Exception
                        MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)

                    End Try
                End With

            End With

        End With
    End Function

    ''' <summary>
    ''' Counts unjustified absences, DIASF. A captured Cap1 is used as is. Otherwise, only when
    ''' PagoVigencia is "NO", the rows in gdtFALTAS for this worker's key are counted, and the count
    ''' is capped at 6 for payroll type "1". With any other PagoVigencia value, DIASF is left as it
    ''' was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim Inicio As Date
                        Dim Corte As Date
                        Dim cnt As Integer = 0

                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1

                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                'con esto podemos filtrar los dias de permiso que corresponden al corte del mes
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicio = mPERIODO.FechaCorteInicial
                                    Corte = mPERIODO.FechaCorteFinal
                                Else
                                    Inicio = mPERIODO.FechaInicial
                                    Corte = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Corte Then
                                    Inicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The worker key has its single quotes doubled so the Select
                                ' filter stays valid.
                                Dim Faltas As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                                cnt = gdtFALTAS.Select(Faltas).Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And cnt > 6 Then

                                    cnt = 6

                                End If

                                .Item("DIASF").Cap1 = cnt
                                .Item("DIASF").Total = cnt

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Worked days, DVIG. A captured value or a non-zero Cap1 is used as is. Otherwise DVIG is
    ''' DiasTrabajados minus DVAC, limited to 15 - DVAC under PagoConfianza for non-"SA" workers in
    ''' a month-end period of at least 15 days. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then

                            .Item("DVIG").Total = .Item("DVIG").Cap1

                        Else

                            If gPARAMS02.PagoConfianza Then

                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then

                                    ' For example, DiasTrabajados 20 with DVAC 3 gives 12. With
                                    ' DiasTrabajados 10 the else branch gives 7.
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

                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Counts absences, DAUS, for types F, I, O, P, R, S and PE between the cut-off dates, one per
    ''' row, and subtracts them from DVIG, flooring at 0. DVIG must already be set. Running this
    ''' twice subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim filtro As String
                        Dim CP As Integer

                        Dim mes As Integer = mPERIODO.FechaCorteFinal.Month.ToString - 1
                        Dim anio As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                        If mes <= 0 Then
                            mes = 12
                            anio -= 1
                        End If

                        Dim fechaini As Date = CDate("23/" & mes & "/" & anio)
                        Dim Fechafin As Date = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                        Dim ds_aus As DataTable = mTRABAJADOR.GetAusentismos

                        ' With no absences table, CP stays 0 and DVIG is unchanged.
                        If ds_aus IsNot Nothing Then
                            filtro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                            'SE DESCUENTAN LOS DIAS DE FALTA, PERMISOS SIN SUELDOS (PE)
                            CP = ds_aus.Select(filtro).Length

                        End If

                        .Item("DAUS").Total = 0
                        .Item("DAUS").Total = CP

                        .Item("DVIG").Total -= .Item("DAUS").Total

                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0


                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Net pay, TOTA = PERC - DEDU, rounded to a whole amount. The rounding difference goes to REDO
    ''' and is added to DEDU, so PERC - DEDU still equals the rounded net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mCONCEPTOS
                'PERCEPCIONES MENOS DEDUCCIONES
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                'MANEJO FINAL DEL NETO
                With .Item("TOTA")

                    ' Math.Round uses banker's rounding by default. For example, 1234.56 becomes
                    ' 1235 with REDO = -0.44; 1234.5 becomes 1234 with REDO = 0.5.
                    Dim TotalNetoDec As Double = System.Math.Round(.Total, 0)
                    Dim Redondeo As Double = .Total - TotalNetoDec
                    Redondeo = System.Math.Round(Redondeo, 2)
                    mCONCEPTOS.Item("REDO").Total = Redondeo
                    .Total = TotalNetoDec
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTOS.Item("REDO").Total

                End With
                Return 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Exempt amounts for the severance concepts are delegated entirely to
    ''' EXENTOS_INDEMNIZACION_G_.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Runs the whole settlement in dependency order. Day counters come first; then earnings, with
    ''' the severance group followed by its exemption step; then the first totals of earnings,
    ''' exempt and taxable; then balances, tax, social security and the other deductions; then
    ''' provisions. PERC and DEDU are totalled again before the final payment step. Any exception
    ''' that escapes a step ends the rest of the sequence, with only a message shown.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO,
                                        LiqPrestamos As Boolean)
        Try

            ' The day counters run before any earnings, because wage, voucher and deduction steps
            ' read their totals.
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The shared wage routines receive "F", the same mode flag passed to the other shared
            ' steps in this run.
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The vacation steps run in this order so that p_20A_VacacionesProporcion can set DVAC
            ' and concept 21's days before p_21_PRIMA_VACACIONAL_FIN_ chooses its branch.
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The severance amounts in 32, 32A, 32B and 33 must all be in place before
            ' c_EXENTOS_INDEMNIZACION_ works out their exempt parts.
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The 40B premium is added to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ can
            ' overwrite 40B's Total.
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN sets 45, which d_53_VALES_DESPENSA_FIN mirrors later as a
            ' deduction.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The first round of totals gives the tax and deduction steps below their income
            ' figures.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement's AplicaPagoSubs flag decides how the tax step treats the subsidy.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction runs only when there are worked days. Its concept 56 in
            ' turn gates d_66_SEGURO_VIVIENDA_FIN_ below.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            End If
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'sindicato
            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            End If

            'Sobre giro
            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The totals are recomputed because the deductions and provisions above changed
            ' concepts after the first round.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
