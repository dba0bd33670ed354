' Computes a worker's settlement payroll as values on concept items of one shared
' CLS_COLLECTION_CONCEPTOS. ProcesarCalculoFiniquito drives the run: day counts first, then
' perceptions, then gross, exempt and taxable totals, then balances, tax, deductions, provisions
' and final totals, mixing the methods here with inherited ones. Methods pass results to each
' other only through that collection: PGR1 gathers taxable amounts, EX-prefixed items hold exempt
' parts, DVIG, DNOM and DVAC carry day counts, and 20A seeds concept 21, so the call order
' matters. Exemption limits come from gPARAMS02 as either the daily UMA or the minimum wage.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports MinetraLogic


''' <summary>
''' Settlement-specific version of CLS_CRYSTAL_LORRITOR. The p_ methods compute perceptions, the d_
''' methods deductions and the c_ methods day counts and totals. All of them write into concept
''' items keyed by code. Each method catches its own exceptions and only shows a message box, so
''' after a failure the values written so far stay in place and the calling sequence carries on.
''' </summary>
Public Class CLS_CRYSTAL_LORRITOR_fin
    Inherits CLS_CRYSTAL_LORRITOR
    Dim OPERACION As String

    'OTRAS PERCEPCIONES
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Overtime and related pay for concepts 10, 11, 17 and 18. Concept 10 pays double hours,
        ' 11 triple hours, and 17 and 18 pay twice the daily wage per unit of Cap1; a nonzero Cap2
        ' with a zero Cap1 is taken as the amount itself. Concepts 10, 17 and 18 share one
        ' exemption cap, filled in that order through EX10, EX17 and EX18, while 11 is fully
        ' taxable. Taxable parts are added to PGR1, so a second call on the same collection adds
        ' to PGR1 again.
        Dim talon As Integer
        Dim ExentoUMA As Double
        Dim salario_diario As Double
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    salario_diario = mTRABAJADOR.SueldoDiario

                    ' Only 10, 11 and EX10 are zeroed; 17, 18, EX17 and EX18 keep whatever the
                    ' collection already held until their own blocks overwrite them, and are left
                    ' as they are when those concepts are not captured.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0


                    ' talon doubles the exemption cap when concept 10's Cap1 is 9 or more: Cap1 =
                    ' 8 gives 1, Cap1 = 9 gives 2. It is read from concept 10 even when 10 is not
                    ' captured, and the same value is used for the caps of 17 and 18.
                    talon = IIf(.Item("10").Cap1 < 9, 1, 2)

                    If .Item("10").Capturado Then

                        ' Cap1 is priced per hour as one eighth of the daily wage, doubled: with
                        ' SueldoDiario 400 and Cap1 = 4, that is 400 / 8 × 2 × 4 = 400. When Cap1
                        ' and Cap2 are both zero or both nonzero, neither assignment runs and
                        ' Total stays at the 0 set above.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            .Item("10").Total = (salario_diario / 8) * 2 * .Item("10").Cap1
                        End If
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' The cap is the daily UMA or the minimum wage, chosen by the concept's
                        ' Exento_UMA flag, times 5 times talon; a base of 100 gives 500 with talon
                        ' 1 and 1000 with talon 2. The same recipe is repeated for 17 and 18 with
                        ' their own flags.
                        ExentoUMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * talon

                        'Si el sueldo diario de este trabajador es menor o igual al salario minimo
                        If salario_diario <= gPARAMS02.SalarioMinimoDf Then
                            ' A worker earning no more than the minimum wage has the whole amount
                            ' exempt; the cap is not applied and nothing goes to PGR1.
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else

                            'Si el tiempo extra es menor al monto exentos
                            If (.Item("10").Total / 2) <= ExentoUMA Then
                                ' Half the amount is exempt while that half fits the cap, and the
                                ' other half is taxable. With Total 400 and a cap of 500, half is
                                ' 200, so EX10 = 200 and PGR1 grows by 200.
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += .Item("10").Total / 2
                                .Item("10").Exento = .Item("10").Total / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                ' When half exceeds the cap, only the cap is exempt: Total 1200
                                ' gives half 600 > 500, so EX10 = 500 and PGR1 grows by 700.
                                .Item("EX10").Total = ExentoUMA
                                .Item("PGR1").Total += (.Item("10").Total - ExentoUMA)
                                .Item("10").Exento = ExentoUMA
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If

                    End If


                    If .Item("11").Capturado Then
                        ' Triple rate on hours: SueldoDiario 400 and Cap1 = 2 give 400 / 8 × 3 × 2
                        ' = 300, all of it taxable and added to PGR1. Cap2 is not consulted for
                        ' this concept.
                        .Item("11").Total = (salario_diario / 8) * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    If .Item("17").Capturado Then


                        ' Unlike concept 10 there is no division by 8, so each unit of Cap1 is
                        ' worth two full daily wages: Cap1 = 3 at SueldoDiario 400 gives 400 × 2 ×
                        ' 3 = 2400.
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            .Item("17").Total = salario_diario * 2 * .Item("17").Cap1
                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        ' The cap is recomputed with 17's own Exento_UMA flag but with the talon
                        ' taken from concept 10.
                        ExentoUMA = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * talon

                        'Si el sueldo diario de este trabajador es menor o igual al salario minimo
                        If salario_diario <= gPARAMS02.SalarioMinimoDf Then
                            ' As for concept 10, a worker at or below the minimum wage has 17
                            ' wholly exempt and the shared cap is not consulted.
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            'Si el tiempo extra es menor al monto exentos
                            If ((.Item("17").Total / 2) + .Item("EX10").Total) <= ExentoUMA Then
                                ' The cap is shared, so the test adds EX10 to half of 17. With a
                                ' cap of 500 and EX10 = 200, a 17 total of 400 fits (200 + 200 ≤
                                ' 500) and EX17 = 200 with 200 more in PGR1.
                                .Item("EX17").Total = .Item("17").Total / 2
                                .Item("PGR1").Total += .Item("17").Total / 2
                                .Item("17").Exento = .Item("17").Total / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                ' Only the room left after EX10 is exempt and the rest of 17 goes
                                ' to PGR1: with a cap of 500, EX10 = 200 and a 17 total of 800,
                                ' half is 400 and 400 + 200 > 500, so EX17 = 300 and PGR1 grows by
                                ' 500.
                                .Item("EX17").Total = ExentoUMA - .Item("EX10").Total
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = ExentoUMA - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If

                        End If

                    End If


                    If .Item("18").Capturado Then

                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            .Item("18").Total = salario_diario * 2 * .Item("18").Cap1
                        End If
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        ExentoUMA = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * talon

                        'Si el sueldo diario de este trabajador es menor o igual al salario minimo
                        If salario_diario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            'Si el tiempo extra es menor al monto exentos
                            If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= ExentoUMA Then
                                ' 18 is last in the chain, so the test adds both EX10 and EX17 to
                                ' half of 18. EX17 is read as it stands in the collection, since
                                ' this method does not reset it when 17 is not captured.
                                .Item("EX18").Total = .Item("18").Total / 2
                                .Item("PGR1").Total += .Item("18").Total / 2
                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                ' With a cap of 500, EX10 = 200 and EX17 = 200, an 18 total of 400
                                ' gives 200 + 400 > 500, so EX18 = 100 and PGR1 grows by 300.
                                .Item("EX18").Total = ExentoUMA - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = ExentoUMA - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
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
    ''' Concept 19 is processed when either Cap is nonzero or it is captured. A nonzero Cap2 wins
    ''' and is priced directly; only the Cap1 path checks the exclusion lists and rest days first.
    ''' Either way Total is count × SueldoDiario × gPARAMS02.PrimaDominical, and the exempt part is
    ''' one daily base (UMA or minimum wage, per Exento_UMA) per unit of the count, with any excess
    ''' added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then
                            ' With Cap2 = 2, SueldoDiario 400 and a factor of 0.25, Total = 200; a
                            ' base of 80 allows 160 exempt, so EX19 = 160 and PGR1 grows by 40. A
                            ' base of 100 allows 200, which is not exceeded, so all 200 is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExentoDiarioUMATMP As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > ExentoDiarioUMATMP * .Item("19").Cap2 Then
                                .Item("EX19").Total = ExentoDiarioUMATMP * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - ExentoDiarioUMATMP * .Item("19").Cap2)
                                .Item("19").Exento = ExentoDiarioUMATMP * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr returns the 1-based position of the worker's code within the
                            ' parameter string, or 0 when absent, so any occurrence, even inside a
                            ' longer code, excludes the worker. An excluded worker has 19 marked
                            ' not captured and the function returns at once, leaving Total, EX19
                            ' and the Exento split as they were.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker with "DOMINGO" as either rest day, compared after Trim, is
                            ' dropped the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExentoDiarioUMATMP As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > ExentoDiarioUMATMP * .Item("19").Cap1 Then
                                .Item("EX19").Total = ExentoDiarioUMATMP * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - ExentoDiarioUMATMP * .Item("19").Cap1)
                                .Item("19").Exento = ExentoDiarioUMATMP * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20A, a day count in Cap1 priced at SueldoDiario, along three paths: a
    ''' captured value, a proportional accrual since the last anniversary for keys other than F09,
    ''' or a table factor for F09. Afterwards its Cap1 becomes DVAC and, when concept 21 is free,
    ''' 21's Cap1, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path. Here the Try sits
    ''' inside the With blocks.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            ' A nonzero Cap1 is a day count priced at SueldoDiario (6 × 400 =
                            ' 2400); otherwise Cap2 is the amount. Either way it is fully taxable
                            ' and added to PGR1, and this path leaves concept 21 as it is.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If

                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Clearing 21 here lets the block after the If copy 20A's computed days
                        ' into 21 and mark it captured.
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False

                        'Acumuladas , Pend, Prestac FA y Prop
                        Dim dtFechaUltimoAniversario As Date
                        Dim DiasEntreAniversario As Integer
                        Dim TotalProActual As Double = 0

                        ' The accrual window starts at the date fnUltimoAniversario returns for
                        ' the hire date, stepped back one year when FechaBaja falls before it.
                        dtFechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < dtFechaUltimoAniversario Then
                            dtFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, dtFechaUltimoAniversario)
                        End If

                        ' DateDiff counts day boundaries crossed, so the +1 makes both ends
                        ' inclusive: from the 1st to the 10th of a month gives 10 days.
                        DiasEntreAniversario = DateDiff(DateInterval.Day, dtFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1

                        Dim FactorPorDia As Double
                        Dim AcumuladoActual As Double
                        Dim MontoProPeriodo As Double
                        Dim PrimaVacacional As Double
                        Dim MontoPrima As Double

                        ' The yearly entitlement is spread over 365 days: PrestacionVacaciones 12
                        ' and 183 days in the window give 12 / 365 × 183 ≈ 6.02 days, and at
                        ' SueldoDiario 400 about 2406.58. TotalProActual is 0, so nothing from
                        ' earlier years is added.
                        FactorPorDia = mTRABAJADOR.PrestacionVacaciones / 365
                        AcumuladoActual = TotalProActual
                        AcumuladoActual += FactorPorDia * DiasEntreAniversario
                        MontoProPeriodo = AcumuladoActual * mTRABAJADOR.SueldoDiario
                        PrimaVacacional = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        MontoPrima = mTRABAJADOR.PrestacionPrimaVacacional / 100


                        ' Cap1 keeps the fractional day count, which becomes DVAC and possibly
                        ' 21's Cap1 below; the amount is fully taxable and added to PGR1.
                        .Item("20A").Cap1 = AcumuladoActual
                        .Item("20A").Total = MontoProPeriodo
                        .Item("PGR1").Total += MontoProPeriodo
                        .Item("20A").Exento = 0

                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' For F09 the days come from FactoresDiferentes by completed years of
                        ' service instead of by accrual, and, unlike the other two paths, nothing
                        ' is added to PGR1.
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False

                        Dim ANTIGUEDAD As Integer
                        ANTIGUEDAD = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so 547 days and 548 days both
                        ' give 1. Anything under one year is raised to 1 two lines down.
                        ANTIGUEDAD \= 365
                        ANTIGUEDAD = Convert.ToInt32(Decimal.Truncate(ANTIGUEDAD))
                        ANTIGUEDAD = IIf(ANTIGUEDAD <= 0, 1, ANTIGUEDAD)

                        Dim FACTOR_DIFERENTE_VACA As Double = 0
                        Dim dt As DataTable
                        ' Only the first row of the returned table is read, and a null
                        ' VACACIONES_DIF gives 0. A table with no rows makes Rows(0) throw, which
                        ' goes to the Catch and skips the DVAC and concept 21 updates.
                        dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, _
                                                           "SAE", _
                                                           "SA", _
                                                           ANTIGUEDAD _
                                                           )

                        If Not dt Is Nothing Then
                            With dt.Rows(0)
                                FACTOR_DIFERENTE_VACA = IIf(Not IsDBNull(.Item("VACACIONES_DIF")), .Item("VACACIONES_DIF"), 0)
                            End With
                        End If

                        ' FACTOR_DIFERENTE_VACA is a Double, so a fractional factor keeps its
                        ' fraction here, unlike the Integer used for the same lookup in p_30.
                        .Item("20A").Cap1 = FACTOR_DIFERENTE_VACA
                        .Item("20A").Total = FACTOR_DIFERENTE_VACA * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                    'DIAS SALDO VACACIONES
                    mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                    ' 21 is seeded only when it has no Cap3, is not captured and has a zero Cap1.
                    ' After either computed path 21 was just cleared, so it takes 20A's days and
                    ' is marked captured; after the captured path a value already given to 21 is
                    ' kept.
                    If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                        If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                            mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS("21").Capturado = True
                        End If
                    End If


                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Concept 20B prices a vacation balance in days at SueldoDiario. The balance is the captured
    ''' Cap1, or, when PagaVac is "SI", the SALDO of the first row for the worker in
    ''' gdtVACACIONESSALDOS, whose PRESTACION and DURACION go into Cap2 and Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mFINIQUITO
                        Dim dr() As DataRow
                        Dim SaldoVacaciones As Integer = 0
                        Dim PrestacionVacaciones As Integer = 0
                        Dim Duracion As Integer = 0

                        If mCONCEPTOS("20B").Capturado Then
                            ' SaldoVacaciones is an Integer, so a captured Cap1 of 4.5 becomes 4
                            ' and 5.5 becomes 6 under round-half-to-even conversion.
                            SaldoVacaciones = mCONCEPTOS("20B").Cap1
                        ElseIf .PagaVac = "SI" Then
                            ' The worker key is concatenated into the Select filter between single
                            ' quotes; when no row matches, the three values stay 0.
                            dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                            If dr.Length > 0 Then
                                ' Assigning the row values to Integer variables rounds them, and a
                                ' DBNull value throws into the Catch before any Cap or Total is
                                ' written.
                                SaldoVacaciones = dr(0)("SALDO")
                                PrestacionVacaciones = dr(0)("PRESTACION")
                                Duracion = dr(0)("DURACION")

                                mCONCEPTOS("20B").Cap1 = SaldoVacaciones
                                mCONCEPTOS("20B").Cap2 = PrestacionVacaciones
                                mCONCEPTOS("20B").Cap3 = Duracion

                            End If

                        End If

                        ' These writes run on every path: when neither source applies, Cap1 to
                        ' Cap3 and Total all end as 0, and on the captured path Cap2 and Cap3 are
                        ' reset to 0.
                        mCONCEPTOS("20B").Cap1 = SaldoVacaciones
                        mCONCEPTOS("20B").Cap2 = PrestacionVacaciones
                        mCONCEPTOS("20B").Cap3 = Duracion

                        ' Five days at SueldoDiario 400 give 2000, all taxable; unlike 20A, this
                        ' amount is not added to PGR1 here.
                        mCONCEPTOS("20B").Total = SaldoVacaciones * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("20B").Exento = 0
                        mCONCEPTOS("20B").Gravado = mCONCEPTOS("20B").Total


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Dispatch for concept 21: a captured 21 or a nonzero Cap3 goes to the inherited captured
    ''' calculation, anything else to the proportional one. Because p_20A_VacacionesProporcion may
    ''' mark 21 captured with its own day count, ProcesarCalculoFiniquito calls it before this
    ''' method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 30 is priced three ways: a captured amount (Cap1 first, then Cap2, else 0), a share
    ''' of PrestacionAguinaldo days for the time worked in the leaving year for keys other than F09,
    ''' or a FactoresDiferentes table factor for F09. The exemption then allows 30 daily bases a
    ''' year, less what mANUALES holds as already exempt under EX30. PGR1 is not touched here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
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

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            Dim FechaAguinaldo As Date

                            ' The year comes from FechaBaja. "01/01" reads the same whether the day
                            ' or the month comes first.
                            FechaAguinaldo = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            ' The counting window starts at the later of 1 January of the leaving
                            ' year and the hire date.
                            If mFINIQUITO.FechaIngreso >= FechaAguinaldo Then
                                FechaAguinaldo = mFINIQUITO.FechaIngreso
                            End If

                            'Obtener ausentismos
                            Dim dtAusent As DataTable
                            Dim expFiltroAusent As String
                            Dim DiasAusent As Integer
                            dtAusent = mTRABAJADOR.GetAusentismos()
                            DiasAusent = 0
                            If Not dtAusent Is Nothing Then
                                ' The dates are written as MM/dd/yyyy between # signs, the
                                ' DataTable expression form for date literals, so the filter reads
                                ' them the same way in any culture. Both bounds are inclusive and
                                ' each matching row counts as one day.
                                expFiltroAusent = "(fecha_ausentismo>=#" & Format(FechaAguinaldo, "MM/dd/yyyy") & "#)" _
                                              & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" _
                                              & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                                'Incluye 'S' suspendido y 'P' permiso con sueldo
                                DiasAusent = dtAusent.Select(expFiltroAusent).Length
                            End If

                            ' Inclusive day count less absences: a window of 181 days with 5
                            ' absence rows gives 176; PrestacionAguinaldo 15 then gives 15 / 365 ×
                            ' 176 ≈ 7.23 days, and at SueldoDiario 400 about 2893.15, with the
                            ' days kept in Cap1.
                            Dim DiasTrabaja As Integer = DateDiff(DateInterval.Day, FechaAguinaldo, mFINIQUITO.FechaBaja) + 1 - DiasAusent
                            Dim FactorAguinaldoPorDIa As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                            Dim DiasAguinaldo As Integer = DiasTrabaja
                            Dim Aguinaldo As Double = FactorAguinaldoPorDIa * DiasAguinaldo * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap1 = FactorAguinaldoPorDIa * DiasAguinaldo
                            .Item("30").Total = Aguinaldo

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            ' FACTOR_DIFERENTE_AGUI is an Integer, so a fractional AGUINALDO_DIF
                            ' is rounded half to even on assignment: 7.5 becomes 8 and 6.5 becomes
                            ' 6.
                            Dim FACTOR_DIFERENTE_AGUI As Integer = 0
                            Dim ANTIGUEDAD As Integer
                            ANTIGUEDAD = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Same as in p_20A: integer division drops the fraction, so 548 days
                            ' counts as 1 year. Zero or less becomes 1.
                            ANTIGUEDAD \= 365
                            ANTIGUEDAD = Convert.ToInt32(Decimal.Truncate(ANTIGUEDAD))
                            ANTIGUEDAD = IIf(ANTIGUEDAD <= 0, 1, ANTIGUEDAD)

                            Dim dt As DataTable
                            dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, _
                                                               "SAE", _
                                                               "SA", _
                                                               ANTIGUEDAD _
                                                               )

                            If Not dt Is Nothing Then
                                ' Same lookup as in p_20A: first row only, a null gives 0, and an
                                ' empty table throws into the Catch before the exemption split is
                                ' computed.
                                With dt.Rows(0)
                                    FACTOR_DIFERENTE_AGUI = IIf(Not IsDBNull(.Item("AGUINALDO_DIF")), .Item("AGUINALDO_DIF"), 0)
                                End With
                            End If

                            .Item("30").Cap1 = FACTOR_DIFERENTE_AGUI
                            .Item("30").Total = FACTOR_DIFERENTE_AGUI * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                    'EXENTOS AGUINALDO
                    Dim ExentoAgui As Double = 0

                    ' The yearly limit is 30 daily bases: a base of 100 gives 3000, and an EX30
                    ' annual accumulation of 1000 leaves 2000; a negative remainder is raised to
                    ' 0.
                    ExentoAgui = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                    ExentoAgui -= mANUALES("EX30").AcumuladoAnual

                    ExentoAgui = IIf(ExentoAgui < 0, 0, ExentoAgui)

                    'Cuando el aguinaldo es mayor al monto exento
                    If .Item("30").Total > ExentoAgui And ExentoAgui > 0 Then
                        ' With 2000 left and an amount of 2893.15, 2000 is exempt and 893.15
                        ' taxable; an amount of 1500 would be wholly exempt, and a remainder of 0
                        ' makes the whole amount taxable.
                        .Item("EX30").Total = ExentoAgui
                        .Item("30").Exento = ExentoAgui
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        'Cuando el aguinaldo es menor al monto exento
                    ElseIf .Item("30").Total <= ExentoAgui And ExentoAgui > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf ExentoAgui = 0 Then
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
    ''' Concept 32 works on the single item through With. Outside F05, a captured item is priced
    ''' from Cap1 as days at SueldoDiario, else Cap2 or Cap3 as an amount; an uncaptured one takes
    ''' its figures from mFINIQUITO. Under F05 the Capturado flag is not consulted and the
    ''' mFINIQUITO figures are priced at Cap3 instead of SueldoDiario. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32")
                'Si el concepto esta capturado
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    'Se usan los datos del finiquito
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' The mFINIQUITO fields are tried in a fixed order, AntiguedadMonto,
                        ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias, and the first
                        ' nonzero one wins. A monetary amount is turned back into days for Cap1 by
                        ' dividing by the daily rate. If all four are zero, the item keeps
                        ' whatever it held.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each: IndemnizacionMeses 3 gives Cap1 = 90 and,
                        ' at SueldoDiario 400, Total = 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Same order of fields, but Cap3 serves as the daily rate: AntiguedadMonto
                        ' 30000 with Cap3 500 gives Cap1 = 60.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32A takes years from Cap1 and the amount from Cap2 when captured, or years from
    ''' mFINIQUITO.AntiguedadDias otherwise. When the years are positive and the key is F03 or the
    ''' worker's Antiguedad is at least 15, Cap1 and Total are recomputed from them, which also
    ''' replaces captured values. The amount is left fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SEGURO_DE_VIDA As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ANIOS As Double

            If mCONCEPTOS("32A").Capturado Then
                ANIOS = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ANIOS = mFINIQUITO.AntiguedadDias
                ANIOS /= 365

                ' A fraction of .49 or more rounds the years up; a smaller one keeps the exact
                ' fraction rather than truncating. 3102 days give 8.498 and become 9; 3000 days
                ' give about 8.219 and stay 8.219.
                If (ANIOS - Convert.ToDouble(Decimal.Truncate(ANIOS)) >= 0.49) Then
                    ANIOS = Decimal.Truncate(ANIOS) + 1
                Else
                    ANIOS = mFINIQUITO.AntiguedadDias / 365
                End If
            End If


            If ANIOS > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 = ANIOS × Antiguedad × 365 and Total = SueldoDiario × Cap1. When both
                    ' conditions hold, the second block writes the same values again.
                    mCONCEPTOS("32A").Cap1 = ANIOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = ANIOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

            End If
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set from Cap1 only when captured; otherwise its Total is left as found.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 33 prices days at SueldoDiario capped at two daily bases (UMA or minimum wage per
    ''' AplicaUma). A captured item uses Cap1 as days at that capped rate, else Cap2 as an amount,
    ''' else 0. An uncaptured one is computed only for key F03 or a worker Antiguedad of 15 or more,
    ''' as mFINIQUITO.PrimaAntiguedad days per year times rounded years. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim ExentoPrimaAntig As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ANTIGUEDAD As Double

            'Si el concepto esta capturado
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    'Si el Sueldo Diario es mayor al Tope Exento por Ley
                    If mTRABAJADOR.SueldoDiario > ExentoPrimaAntig * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (ExentoPrimaAntig * 2)
                    Else 'Si el sueldo es menor o igual al Tope
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' ClaveFiniquito is compared without Trim here, as in p_32 and p_32A, so a key
                ' padded with spaces does not match, unlike the trimmed tests in p_20A and p_30.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ANTIGUEDAD = mFINIQUITO.Antiguedad
                    ' Years come from mFINIQUITO.Antiguedad: a fraction of .49 or more rounds up
                    ' and anything less is truncated, so 7.6 becomes 8 and 7.3 becomes 7.
                    ' PrimaAntiguedad 12 for 8 years at the 200 cap gives 19200.
                    If (ANTIGUEDAD - Convert.ToDouble(Decimal.Truncate(ANTIGUEDAD))) >= 0.49 Then
                        ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD) + 1
                    Else
                        ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD)
                    End If

                    'Si el Sueldo Diario es mayor al Tope Exento por Ley
                    If mTRABAJADOR.SueldoDiario > ExentoPrimaAntig * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (ExentoPrimaAntig * 2) * (mFINIQUITO.PrimaAntiguedad) * ANTIGUEDAD
                    Else 'Si el sueldo es menor o igual al Tope
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * ANTIGUEDAD
                    End If
                End If


                ' The 15-year test reads the worker's Antiguedad while the rounding reads the
                ' settlement's; when the F03 block already ran, this one writes the same values
                ' again.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ANTIGUEDAD = mFINIQUITO.Antiguedad
                    If (ANTIGUEDAD - Convert.ToDouble(Decimal.Truncate(ANTIGUEDAD))) >= 0.49 Then
                        ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD) + 1
                    Else
                        ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD)
                    End If

                    'Si el Sueldo Diario es mayor al Tope Exento por Ley
                    If mTRABAJADOR.SueldoDiario > ExentoPrimaAntig * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (ExentoPrimaAntig * 2) * (mFINIQUITO.PrimaAntiguedad) * ANTIGUEDAD
                    Else 'Si el sueldo es menor o igual al Tope
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * ANTIGUEDAD
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes Cap1 when captured, and in every case adds its Total to PGR1 and marks it
    ''' fully taxable, so an uncaptured item contributes whatever Total it already carried.
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and adds into 40B after this contribution.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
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
    ''' Concept 41A prefers a nonzero Cap2 over Cap1 when captured and copies the result to 53E. Its
    ''' Total then goes to PGR1 and is marked fully taxable whether captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then

                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total 'TRASPASO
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
    ''' Captured 41C days are priced at SueldoDiario and added into 40B's Total, whose Gravado is
    ''' recomputed to match; 41C's own Total, captured or not, is what reaches PGR1. Cap1 = 2 at 400
    ''' adds 800 to both 40B and PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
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
    ''' Concept 44 is wholly exempt. Captured amounts come from Cap1, Cap2 or Cap3 in that order;
    ''' otherwise it is saldo 54 plus concept 42's Total, e.g. 5000 + 300 = 5300. EX44 is assigned
    ''' here while p_44A adds to it, so this method has to run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' When saldo 54 is missing, Total and Exento are not reset, so concept 42 is
                    ' added to whatever they already held.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of p_44 for concept 44A with saldo 54A: fully exempt, captured amounts in Cap order,
    ''' else saldo plus concept 42's Total. Its exempt amount is added to EX44 instead of replacing
    ''' it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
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
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45 is priced from a count of provable days: DVIG when it alone is nonzero, DNOM
    ''' whenever DNOM is nonzero, 0 when both are zero, and then SEPD and DPEND added. The exempt
    ''' limit is one daily base per provable day. Concept 49 carries the amount with its exempt and
    ''' taxable split and EX49 the exempt part.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim TrabVigenteMesAnterior As Double
                        Dim TrabVigenteMesActual As Double
                        Dim DiasComprobables As Integer

                        TrabVigenteMesAnterior = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, _
                                                                                mPERIODO.Ejercicio, _
                                                                                mPERIODO.MesAcumula)

                        TrabVigenteMesActual = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, _
                                            mPERIODO.Ejercicio, _
                                            mPERIODO.MesAcumula)

                        'Si el trabajador estaba vigente en el mes anterior
                        If (.Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0) Then

                            ' DiasComprobables is an Integer, so a fractional day total is rounded
                            ' half to even when stored. With DVIG 10, DNOM 0, SEPD 2 and DPEND 1
                            ' the count is 13.
                            DiasComprobables = .Item("DVIG").Total

                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then

                            DiasComprobables = .Item("DNOM").Total

                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then

                            DiasComprobables = .Item("DNOM").Total

                        End If

                        DiasComprobables = DiasComprobables + .Item("SEPD").Total + .Item("DPEND").Total

                        'Cuota Mensul
                        Dim ValesDespensa As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                        ' The multiplication and division by 30 cancel, so the limit is one daily
                        ' base per provable day: a base of 100 and 13 days give 1300.
                        ValesDespensa /= 30
                        ValesDespensa *= DiasComprobables
                        Dim VALES_DESPENSA As Double = 0
                        Dim TOPE As Double

                        .Item("45").Total = VALES_DESPENSA

                        If .Item("45").Capturado Then
                            ' A captured Cap1 is the amount and is wholly exempt through 49 and
                            ' EX49.
                            VALES_DESPENSA = mCONCEPTOS("45").Cap1
                            .Item("45").Total = VALES_DESPENSA
                            .Item("49").Total = .Item("45").Total

                            .Item("EX49").Total = VALES_DESPENSA

                            .Item("49").Exento = VALES_DESPENSA
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else

                            'SP Al menos que sea SP
                            Dim ADS As Double
                            ' The factor depends only on whether the trimmed worker type starts
                            ' with "S".
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                ADS = gPARAMS02.ValesDespensaSp
                            Else
                                ADS = gPARAMS02.ValesDespensaCp
                            End If

                            ' With SueldoDiario 400, 13 days and a factor of 0.1, 45 = 520, under
                            ' the 1300 limit, so all 520 is exempt; a factor of 0.3 gives 1560, of
                            ' which 1300 is exempt and 260 taxable. 45 keeps the full amount, and
                            ' none of this is added to PGR1 here.
                            VALES_DESPENSA = mTRABAJADOR.SueldoDiario * DiasComprobables * ADS
                            .Item("45").Total = VALES_DESPENSA
                            TOPE = IIf((.Item("45").Total <= ValesDespensa), .Item("45").Total, ValesDespensa)

                            .Item("49").Total = .Item("45").Total

                            .Item("EX49").Total = TOPE

                            .Item("49").Exento = TOPE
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
    ''' Concept 45A is zeroed and then set only when captured: a nonzero Cap2 is used as is,
    ''' otherwise Cap1 is prorated for company "005" in a month-end period with branch "005" or
    ''' "012" and capped at 30 daily bases rounded to whole units. The result is added to PGR1 as
    ''' fully taxable; any other company leaves it at 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            ' DiasDelMes is the length of the month containing the period's
                            ' FechaInicial, such as 28 or 29 for February.
                            Dim DiasDelMes As Double = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                            Dim DiasComprobAcumulado As Double
                            Dim DiasComprobMensual As Double
                            Dim ExentosAcumulados As Double


                            .Item("45A").Total = 0

                            'Cargar Kardex Basico
                            mTRABAJADOR.LoadKardexBasico()

                            'Cuota Mensul
                            DiasComprobAcumulado = .Item("DVIG").Total + .Item("DVAC").Total + _
                                          .Item("SEPD").Total + .Item("DPEND").Total
                            ' Provable days are DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO,
                            ' all from the current concepts; DVIG 20 and DAUS 2 with the rest 0
                            ' give 18.
                            DiasComprobAcumulado -= .Item("DAUS").Total 'Se restan los dias de ausentismo
                            DiasComprobAcumulado += .Item("DIASO").Total

                            DiasComprobMensual = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + _
                                                 mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            DiasComprobMensual -= mANUALES("DAUS").AcumuladoMensual 'Se restan los dias de ausentismo
                            DiasComprobMensual += mANUALES("DIASO").AcumuladoMensual

                            ExentosAcumulados = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            ' The cap is rounded to whole units: a base of 103.27 gives 3098.1,
                            ' stored as 3098.
                            ExentosAcumulados = Math.Round(ExentosAcumulados, 0)

                            If .Item("45A").Capturado Then
                                If .Item("45A").Cap2 <> 0 Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin And mTRABAJADOR.ClaveSucursal.Trim = "005" Then

                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            ' Category "C" prorates over a flat 30 days, others
                                            ' over the calendar days of the period's starting
                                            ' month: Cap1 900 and 20 days give 600, or about
                                            ' 580.65 in a 31-day month.
                                            .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasComprobAcumulado
                                        Else
                                            .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasComprobAcumulado
                                        End If

                                    End If

                                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin And mTRABAJADOR.ClaveSucursal.Trim = "012" Then

                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasComprobAcumulado
                                        Else
                                            .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasComprobAcumulado
                                        End If

                                    End If

                                    ' The cap applies only on this Cap1 path: with a base of 100
                                    ' it is 3000, so a prorated 3500 drops to 3000, while a Cap2
                                    ' amount is used uncapped.
                                    If .Item("45A").Total > ExentosAcumulados Then
                                        .Item("45A").Total = ExentosAcumulados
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
    ''' Concept 49Y takes a captured amount from Cap1, Cap2 or Cap3 in that order, or otherwise the
    ''' balance of saldo 64 when present; with no saldo it is left as found.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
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
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only when captured, from the first nonzero of Cap1, Cap2 and Cap3, or 0.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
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
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settlement income tax is delegated entirely to CalculaISRFiniquitoIncisoC with the same
    ''' arguments and the AplicaPagoSubs flag; being Overridable, a subclass can replace the
    ''' calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal AplicaPagoSubs As Boolean)
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, or mirrors the Total of perception 45 with a negative
    ''' value raised to 0, so it depends on p_45_ValesDespensa_FIN having run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Deduction 54B returns both savings balances: saldo 54 plus saldo 54A (0 when missing) plus
    ''' twice concept 42's Total, less the 54B already accumulated this year in mANUALES; 5000 +
    ''' 3000 + 2 × 300 − 1000 = 7600. With saldo 54 missing nothing is computed, even if 54A exists,
    ''' and a captured amount follows the usual Cap order.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim AcumuladoAnual54B As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS("54B")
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
                        If Not mSALDOS("54") Is Nothing Then
                            .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + mCONCEPTOS.Item("42").Total * 2 - AcumuladoAnual54B

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58 is zeroed, then takes a captured Cap1 or, when DVIG is nonzero, one of the
    ''' rules below chosen by category, company and branch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        Dim tope As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mCONCEPTOS.Item("58").Total = 0
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            'Si el trabajador tiene percepciones en el periodo
                            If mCONCEPTOS.Item("DVIG").Total <> 0 Then

                                ' And binds tighter than Or, so this reads as (category "S" with a
                                ' nonzero CuotaSindicalMonto outside the listed companies) Or
                                ' (company "005" with a branch other than "005"). The second part
                                ' pays the flat amount whatever the category or parameter; company
                                ' "005" with branch "005" still gets it through the first part
                                ' when the category is "S" and the amount is nonzero.
                                If .CategoriaFactor.Trim = "S" And (gPARAMS02.CuotaSindicalMonto <> 0) And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                Else

                                    If .CategoriaFactor.Trim = "S" Then

                                        If .ClaveCompania.Trim = "003" Then
                                            ' Company "003": 3% of SueldoDiario per DNOM day, e.g.
                                            ' 400 × 0.03 × 15 = 180.
                                            mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                        End If


                                        If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                            ' Company "009" with payroll days: twice
                                            ' CuotaSindicalMonto less the 58A amount accumulated
                                            ' this month, e.g. 2 × 50 − 30 = 70.
                                            mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                                        End If

                                    End If

                                End If

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58A applies only to companies "009" and "012", category "S" and at least one DNOM
    ''' day. A captured Cap1 is used as is; otherwise the month's accumulation is topped up to 69,
    ''' so 40 already taken gives 29. At 69 or more Total is not written and keeps its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR

                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            Else
                                If mANUALES("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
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
    ''' Same rule as d_58A for deduction 58B with a monthly ceiling of 5: 2 already taken gives 3,
    ''' and at 5 or more Total is left as found.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR

                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            Else
                                If mANUALES("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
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
    ''' Deduction 66 applies only when deduction 56 has a nonzero Total and is set to 0 otherwise. A
    ''' captured item takes the first nonzero Cap or 0; otherwise the bimonthly accumulation is
    ''' topped up to PolizaSeguroInfonavit, e.g. 100 − 60 = 40, or 0 once reached.
    ''' ProcesarCalculoFiniquito also calls it only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else

                            Dim TopePolizaSeguro As Double = gPARAMS02.PolizaSeguroInfonavit
                            If mANUALES("66").AcumuladoBimestral < TopePolizaSeguro Then
                                .Item("66").Total = TopePolizaSeguro - mANUALES("66").AcumuladoBimestral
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
    ''' Deduction 99 is set from Cap1 only when captured and is otherwise left as found.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity days are the worker's absence rows of type 'I'. The window is the cut dates when
    ''' TipoCorteIncapacidades is "A" and the period dates otherwise, and starts at FechaUltimoMov
    ''' instead when that date falls inside it. A captured Cap1 bypasses the count, and no absence
    ''' table gives 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dtFecha1 As Date, dtFecha2 As Date
                        Dim dtAusent1 As DataTable
                        Dim expFiltroAusent As String
                        Dim DiasAusent As Integer = 0

                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dtFecha1 = mPERIODO.FechaCorteInicial
                                dtFecha2 = mPERIODO.FechaCorteFinal
                            Else
                                dtFecha1 = mPERIODO.FechaInicial
                                dtFecha2 = mPERIODO.FechaFinal
                            End If

                            ' With a window from the 1st to the 15th and a last movement on the
                            ' 8th, only days 8 to 15 are counted; a movement outside the window
                            ' leaves the start unchanged.
                            If Not (mTRABAJADOR.FechaUltimoMov < dtFecha1 Or mTRABAJADOR.FechaUltimoMov > dtFecha2) Then
                                dtFecha1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            dtAusent1 = mTRABAJADOR.GetAusentismos()
                            If Not dtAusent1 Is Nothing Then
                                expFiltroAusent = "(fecha_ausentismo>=#" & Format(dtFecha1, "MM/dd/yyyy") & "#)" _
                                                  & " AND (fecha_ausentismo<=#" & Format(dtFecha2, "MM/dd/yyyy") & "#)" _
                                                  & " AND (tipo_ausentismo IN ('I'))"
                                DiasAusent = dtAusent1.Select(expFiltroAusent).Length

                            End If


                            .Item("DINCAP").Total = DiasAusent
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence days are counted only when PagoVigencia is "NO"; otherwise DIASF keeps
    ''' its prior values unless captured. The count is the number of rows for the worker's key in
    ''' gdtFALTAS, stored in both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim expFiltroAusent As String
                        Dim DiasAusent As Integer = 0
                        Dim dtFecha1 As Date, dtFecha2 As Date

                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dtFecha1 = mPERIODO.FechaCorteInicial
                                    dtFecha2 = mPERIODO.FechaCorteFinal
                                Else
                                    dtFecha1 = mPERIODO.FechaInicial
                                    dtFecha2 = mPERIODO.FechaFinal
                                End If

                                'Si el trabajador ingreso más tarde al periodo
                                If Not (mTRABAJADOR.FechaUltimoMov < dtFecha1 Or mTRABAJADOR.FechaUltimoMov > dtFecha2) Then
                                    dtFecha1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter selects by worker key only, so each row in gdtFALTAS
                                ' for the worker is counted whatever its date.
                                expFiltroAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                DiasAusent = gdtFALTAS.Select(expFiltroAusent).Length


                                'Topar a 6 para semanales
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasAusent > 6 Then
                                    ' Eight rows on payroll type "1" give 6.
                                    DiasAusent = 6
                                End If

                                .Item("DIASF").Cap1 = DiasAusent
                                .Item("DIASF").Total = DiasAusent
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
    ''' DVIG is Cap1 when Cap1 is nonzero or captured. Otherwise it is DiasTrabajados less DVAC,
    ''' except that with PagoConfianza set, a worker type other than "SA" and a month-end period, a
    ''' period of 15 days or more with more than 15 days worked gives 15 less DVAC. A negative
    ''' result, captured ones included, is raised to 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else

                            'parametro indica si el trabajador tiene pago de vigencia
                            If gPARAMS02.PagoConfianza Then

                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then

                                    ' DiasTrabajados 20 and DVAC 3 give 15 − 3 = 12, while
                                    ' DiasTrabajados 15 falls to the other branch and also gives
                                    ' 12, so the limit only matters above 15.
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then

                                        .Item("DVIG").Total = (15 - .Item("DVAC").Total)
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

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates,
    ''' inclusive, stores the count in DAUS and subtracts it from DVIG, raising a negative DVIG to
    ''' 0. Since DVIG is reduced in place, this has to follow the DVIG calculation, and a second
    ''' call would subtract again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim MesInicial As Integer
                        Dim AñoInicial As Integer

                        MesInicial = CInt((.FechaCorteFinal.Month).ToString) - 1
                        AñoInicial = CInt(.FechaCorteFinal.Year.ToString)

                        If MesInicial <= 0 Then
                            MesInicial = 12
                            AñoInicial = AñoInicial - 1
                        End If


                        Dim FechaInicial As Date = CDate("23" & "/" & MesInicial & "/" & AñoInicial)
                        Dim FechaFinal As Date = CDate("22" & "/" & (.FechaCorteFinal.Month).ToString & "/" & (.FechaCorteFinal.Year).ToString)

                        Dim dtAusent As DataTable
                        Dim expFiltroAusent As String
                        Dim DiasAusent As Integer

                        dtAusent = mTRABAJADOR.GetAusentismos()
                        If Not dtAusent Is Nothing Then
                            expFiltroAusent = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#)" _
                                          & " AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#)" _
                                          & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))" ' Incluye 'S' suspendido y 'P' permiso con sueldo
                            DiasAusent = dtAusent.Select(expFiltroAusent).Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = DiasAusent

                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay TOTA is PERC less DEDU rounded to whole units, and the rounding difference goes to
    ''' REDO and into DEDU, so PERC − DEDU still equals TOTA. PERC 10000.75 and DEDU 2000.30 give
    ''' 8000.45, so TOTA 8000, REDO 0.45 and DEDU 2000.75.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim TOTA_, REDO_ As Double
                ' Math.Round with no mode rounds halves to even: 8000.5 gives 8000 and 8001.5
                ' gives 8002. A value such as 8000.6 rounds up to 8001, leaving REDO −0.4, which
                ' lowers DEDU.
                TOTA_ = System.Math.Round(.Item("TOTA").Total, 0)

                REDO_ = .Item("TOTA").Total - TOTA_
                REDO_ = System.Math.Round(REDO_, 2)

                .Item("REDO").Total = REDO_
                .Item("TOTA").Total = TOTA_

                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the inherited EXENTOS_INDEMNIZACION_G_ on the same collection; ProcesarCalculoFiniquito
    ''' calls it after concepts 32, 32A, 32B and 33 hold their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the complete settlement calculation on the collections passed in. Each step reads what
    ''' earlier steps wrote, so the order is part of the logic: day counts, then perceptions, then
    ''' gross, exempt and taxable totals, then balances and deductions, tax, provisions and the
    ''' final totals. Several steps are the versions in this class and the rest are inherited.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO,
                                       ByVal LiqPrestamos As Boolean)

        Try

            '****************DIAS*******************

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FIN
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FIN
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVAC is computed before DVIG and DNOM, and all three before the perceptions, such as
            ' the vales methods, that read them.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count runs only for a "SEMANAL" period whose TipoNomina is not "6";
            ' otherwise SEPD keeps whatever the collection held, and p_45 and p_45A add it in as
            ' it stands.
            If (mPERIODO.Categoria.Trim = "SEMANAL") And (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '****************PERCEPCIONES*******************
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

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime runs before the totals below because it feeds PGR1 and the EX items.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) 'FIN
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

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'P_VACACIONES
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 20A runs before p_21_PRIMA_VACACIONAL_FIN_ because it may mark concept 21 captured
            ' with its own day count, and it sets DVAC, which p_45A reads later.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The aguinaldo exemption reads the yearly accumulation in mANUALES, so its split
            ' allows for amounts exempt earlier in the year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Indemnity exemptions are computed once 32, 32A, 32B and 33 hold their amounts.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B adds its Total to PGR1 before p_41C adds into that Total; 41C's own step carries
            ' that part to PGR1.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") ' caja de ahorro
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vales run after the day counts and p_42, and before d_53 mirrors 45 as a deduction
            ' further down.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'FIN
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'FIN
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'Liquidaciones
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '***************PERCEPCIONES*****************
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Gross, exempt and taxable totals are taken once every perception is set, ahead of
            ' the balances, deductions and tax that follow.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Balances and deductions follow the gross totals; LiqPrestamos is passed through
            ' unchanged.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax uses the subsidy flag carried on mFINIQUITO.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs) 'FIN MESUAL

            'ISPT A 86, le llame d_ no son deducciones
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FIN
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES) 'FIN CAJA DE AHORRO

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit here and deduction 66 further down are calculated only when DVIG
            ' is positive; otherwise they keep whatever the collection held.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 58 reads the month's 58A accumulation from mANUALES rather than the current 58A, so
            ' the order among 58, 58A and 58B does not change their results.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'FIN
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed and DEDU taken after every deduction and provision, so the final
            ' figures include everything above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
