' Computes the per-concept amounts for a finiquito run on top of CLS_CRYSTAL_CUN_034. It reads
' captured inputs (Capturado, Cap1 to Cap3), worker, period and finiquito data, plus the global
' parameters in gPARAMS02. It writes Total, Exento and Gravado into concepts keyed by string
' codes, and often adds the taxed part to the PGR1 concept. ProcesarCalculoFiniquito drives a
' fixed sequence: day counters first, then perceptions, totals, deductions, provisions and final
' totals. All state is shared through the mutable mCONCEPTOS collection, so later steps read
' totals written by earlier ones, and reordering calls changes results. Option Strict Off allows
' the implicit Object, String, Date and Integer conversions the code relies on.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.ACCESO_DATOS
Imports Procnasa
Imports Minetra.BL
Imports Minetra.DA
Imports Minetra.UI
Imports Minetra.MD
Imports Minetra.BE



Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.DBA

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Every method shown here wraps its body in Try/Catch and reports failures through a MessageBox
''' instead of rethrowing. A failing concept therefore keeps whatever values it had reached, and
''' ProcesarCalculoFiniquito carries on with the next step.
''' </summary>
Public Class CLS_CRYSTAL_CUN_034_fin
    Inherits CLS_CRYSTAL_CUN_034

    Private OPERACION As String

#Region "Conceptos Nomina"

    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18. For 10, 17 and 18 it splits each Total into an
    ''' exempt part and a taxed part, all sharing one exemption limit. Concept 10 must be worked out
    ''' first because 17 and 18 subtract its EX10 amount from that shared limit.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Only concepts 10, 11 and EX10 are cleared on entry. The totals of 17, 18,
                    ' EX17 and EX18 keep any earlier value until their own branch overwrites it.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0

                    Dim factorHorasDobles As Integer
                    ' The multiplier depends only on concept 10's Cap1. Below 9 it is 1, and from
                    ' 9 upward it is 2, which doubles the limit for 10, 17 and 18 alike.
                    factorHorasDobles = IIf(.Item("10").Cap1 < 9, 1, 2) 'no se estaban contando las horas extras dobles

                    If .Item("10").Capturado Then
                        ' Cap1 is read as a count and Cap2 as a direct amount. When both are
                        ' non-zero, neither branch runs and Total stays at the zero set above.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            ' Pays an hourly rate of SueldoDiario/8, doubled. For example,
                            ' SueldoDiario 400 and Cap1 6 gives 400/8*2*6 = 600.
                            .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                        End If
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If
                        ' The limit base is the UMA or the minimum wage, depending on Exento_UMA,
                        ' times 5 and times the multiplier. With a base of 250 and a multiplier of
                        ' 1, the limit is 1250.
                        Dim LimiteDiario As Double = IIf(.Item("10").Exento_UMA, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf)) * 5 * factorHorasDobles
                        ' Workers earning at or below the minimum wage get the whole amount
                        ' exempt. Nothing is added to PGR1 in that case, because Gravado comes out
                        ' as zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Half the Total is exempt while that half fits under the limit. With
                            ' a Total of 600 and a limit of 1250, 300 is exempt, 300 is taxed, and
                            ' PGR1 grows by 300.
                            If .Item("10").Total / 2 <= LimiteDiario Then
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += (.Item("10").Total / 2)
                                .Item("10").Exento = .Item("10").Total / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                ' When half exceeds the limit, the exemption is capped at the
                                ' limit and the whole remainder is taxed. For example, a Total of
                                ' 3000 against a limit of 1250 gives 1250 exempt and 1750 added to
                                ' PGR1.
                                .Item("EX10").Total = LimiteDiario
                                .Item("PGR1").Total += (.Item("10").Total - LimiteDiario)
                                .Item("10").Exento = LimiteDiario
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If
                    End If

                    ' Concept 11 pays triple the hourly rate and is fully taxed. For example,
                    ' SueldoDiario 400 and Cap1 2 gives 400/8*3*2 = 300, all of it added to PGR1.
                    If .Item("11").Capturado Then
                        'tomar si pagan el doble o dos veces
                        .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    If .Item("17").Capturado Then
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            ' Concept 17 uses twice the full daily wage per unit of Cap1, not the
                            ' hourly rate.
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If
                        ' This limit is built the same way as concept 10's. Only the UMA or
                        ' minimum-wage choice follows concept 17's own Exento_UMA flag.
                        Dim LimiteDiario As Double = IIf(.Item("17").Exento_UMA, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf)) * 5 * factorHorasDobles
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The room left is the limit minus what EX10 already used. For
                            ' example, a limit of 1250 with EX10 at 300 leaves 950 for half of
                            ' concept 17.
                            If (.Item("17").Total / 2 + .Item("EX10").Total) <= LimiteDiario Then
                                .Item("EX17").Total = .Item("17").Total / 2
                                .Item("PGR1").Total += (.Item("17").Total / 2)
                                .Item("17").Exento = .Item("17").Total / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                ' When half of 17 does not fit, the exemption becomes whatever
                                ' room is left after EX10. PGR1 receives the rest of 17's Total.
                                .Item("EX17").Total = LimiteDiario - .Item("EX10").Total
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = LimiteDiario - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If
                    End If

                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            ' Concept 18 uses the same per-day double rate as concept 17.
                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                        End If
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If
                        Dim LimiteDiario As Double = IIf(.Item("18").Exento_UMA, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf)) * 5 * factorHorasDobles
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Concept 18 can only use the room left after both EX10 and EX17. That
                            ' makes the three concepts draw on one common limit, in the order 10,
                            ' 17, 18.
                            If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= LimiteDiario Then
                                .Item("EX18").Total = .Item("18").Total / 2
                                .Item("PGR1").Total += (.Item("18").Total / 2)
                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                ' For example, a limit of 1250, EX10 300 and EX17 700 leave 250
                                ' exempt for concept 18, and the rest of its Total is taxed.
                                .Item("EX18").Total = LimiteDiario - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = LimiteDiario - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If
                        End If
                    End If


                End With

            End With
        Catch ex As Exception
            ' Any failure in this method stops the remaining overtime concepts. Those already
            ' computed keep their values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 from either a Cap2 count or a Cap1 count. The exemption is limited per
    ''' unit to one UMA or one minimum-wage day. Workers excluded by the parameter lists or by a
    ''' DOMINGO rest day are marked not captured.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' With nothing captured and both Cap values at zero, the concept is left
                    ' untouched.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then

                    Else
                        ' Cap2 takes priority over Cap1. When Cap2 is used, the exclusion lists
                        ' below are not consulted.
                        If .Item("19").Cap2 <> 0 Then 'para los que se les paga el dia
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim LimiteDiario As Double = IIf(.Item("19").Exento_UMA, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf))
                            ' The limit scales with the count. For example, a base of 250 and Cap2
                            ' 2 allows 500 exempt; a Total of 2*400*0.25 = 200 then stays fully
                            ' exempt.
                            If .Item("19").Total > LimiteDiario * .Item("19").Cap2 Then
                                .Item("EX19").Total = LimiteDiario * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - LimiteDiario * .Item("19").Cap2)
                                .Item("19").Exento = LimiteDiario * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ' Cap1 is used only when Cap2 is zero.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr does a substring test against a parameter string, so any
                            ' worker type contained anywhere in that text, even inside a longer
                            ' code, excludes the worker. The same test is applied to the
                            ' department and the position below.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                GoTo Salir
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                GoTo Salir
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                GoTo Salir
                            End If
                            ' A worker whose Descanso1 or Descanso2 is exactly DOMINGO after
                            ' trimming is excluded from this concept.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                GoTo Salir
                            End If

                            ' The amount is Cap1 times the daily wage times the PrimaDominical
                            ' rate. For example, Cap1 2, wage 400 and rate 0.25 give 200.
                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                            Dim LimiteDiario As Double = IIf(.Item("19").Exento_UMA, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf))
                            ' The exempt limit is the base times Cap1. Any excess above it is
                            ' taxed and added to PGR1.
                            If .Item("19").Total > LimiteDiario * .Item("19").Cap1 Then
                                .Item("EX19").Total = LimiteDiario * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - LimiteDiario * .Item("19").Cap1)
                                .Item("19").Exento = LimiteDiario * .Item("19").Cap1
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

' The exclusion branches jump here, skipping the rest of the calculation. The concept keeps its
' earlier Total, with Capturado set to False.
Salir:


    End Function

    ''' <summary>
    ''' Computes concept 20A. A captured value is used when present. Otherwise the proportion is
    ''' taken from the last anniversary, or from a lookup table for finiquito F09. It then publishes
    ''' the day count into DVAC and seeds concept 21 so that p_21_PRIMA_VACACIONAL_FIN_ takes its
    ''' captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            ' A captured 20A uses Cap1 days at the daily wage, falling back to Cap2 as a direct
            ' amount. The result is fully taxed and added to PGR1.
            If mCONCEPTOS_.Item("20A").Capturado Then
                If mCONCEPTOS_.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("20A").Total = mCONCEPTOS_.Item("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                Else
                    mCONCEPTOS_.Item("20A").Total = mCONCEPTOS_.Item("20A").Cap2
                End If
                mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("20A").Total
                mCONCEPTOS_.Item("20A").Exento = 0
                mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total - mCONCEPTOS_.Item("20A").Exento
            Else
                ' Before computing, concept 21 is cleared so the seeding step at the end can fill
                ' it with the new day count.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    Dim dblDiasVacaciones As Double = 0
                    Dim DIAS As Integer
                    Dim VacacionesDiarias As Double
                    Dim VacacionesPeriodo As Double
                    Dim VacacionesPago As Double
                    Dim fechaAniversario As Date

                    ' The anniversary is moved back one year when the termination date falls
                    ' before it. This keeps the counted span inside a single service year.
                    fechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < fechaAniversario Then
                        fechaAniversario = DateAdd(DateInterval.Year, -1, fechaAniversario)
                    End If
                    ' The span counts both ends. An anniversary on day one and a termination on
                    ' day 73 give 73 days.
                    DIAS = DateDiff(DateInterval.Day, fechaAniversario, mFINIQUITO.FechaBaja) + 1
                    ' The entitlement accrues per calendar day. For example, 12 days a year over
                    ' 73 days gives 12/365*73 = 2.4 days, paid as 2.4*400 = 960.
                    VacacionesDiarias = mTRABAJADOR_.PrestacionVacaciones / 365
                    VacacionesPeriodo = dblDiasVacaciones
                    VacacionesPeriodo += (VacacionesDiarias * DIAS)
                    VacacionesPago = VacacionesPeriodo * mTRABAJADOR_.SueldoDiario
                    Dim PagoPrimaVac As Double = mCONCEPTOS_.Item("20A").Total * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)

                    ' Cap1 holds the fractional day count. That value is later copied into DVAC
                    ' and into concept 21.
                    mCONCEPTOS_.Item("20A").Cap1 = VacacionesPeriodo
                    mCONCEPTOS_.Item("20A").Total = VacacionesPago
                    mCONCEPTOS_.Item("PGR1").Total += VacacionesPago
                    mCONCEPTOS_.Item("20A").Exento = 0
                    mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total - mCONCEPTOS_.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' For F09, years of service come from hire to termination, counted
                    ' inclusively. Unlike the other branches, this path does not add to PGR1.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    Dim DIAS As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Dividing by 365 gives a Double, and CInt rounds it to the nearest whole
                    ' number, with ties going to even. For example, 547 days becomes 1 year and
                    ' 548 days becomes 2; the Truncate that follows leaves the integer unchanged.
                    DIAS = CInt(DIAS / 365)
                    DIAS = Convert.ToInt32(Decimal.Truncate(DIAS))

                    ' At least one year is always used for the lookup.
                    DIAS = IIf(DIAS <= 0, 1, DIAS)

                    Dim VacacionesPeriodo As Double = 0
                    ' Only VACACIONES_DIF from the first returned row is used, and a DBNull value
                    ' counts as zero. An empty table makes Rows(0) throw, which is caught below
                    ' and leaves 20A as it was before this branch.
                    Dim mDataTable As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DIAS)
                    If mDataTable IsNot Nothing Then
                        Dim mDataRow As DataRow = mDataTable.Rows(0)
                        VacacionesPeriodo = IIf(Not (IsDBNull(mDataRow("VACACIONES_DIF"))), (mDataRow("VACACIONES_DIF")), (0))
                    End If
                    mCONCEPTOS_.Item("20A").Cap1 = VacacionesPeriodo
                    mCONCEPTOS_.Item("20A").Total = VacacionesPeriodo * mTRABAJADOR_.SueldoDiario
                    mCONCEPTOS_.Item("20A").Exento = 0
                    mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total - mCONCEPTOS_.Item("20A").Exento
                End If

            End If

            ' DVAC is overwritten with 20A's day count, replacing any earlier value.
            ' p_45A_ComplementoVales_FIN_ reads it later.
            mCONCEPTOS("DVAC").Total = mCONCEPTOS_.Item("20A").Cap1
            ' Concept 21 is seeded only when it has no Cap3 and is not captured. Marking it
            ' captured here routes p_21_PRIMA_VACACIONAL_FIN_ to its captured variant.
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = mCONCEPTOS_.Item("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 20B, the outstanding vacation balance, at the daily wage. The balance comes
    ''' from the captured Cap1 or from the global gdtVACACIONESSALDOS table. The result is fully
    ''' taxed but is not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mFINIQUITO_ As CLS_FINIQUITO = mFINIQUITO

        Try
            ' These are Integers, so a fractional balance is rounded to the nearest whole day,
            ' with ties to even. For example, 3.5 becomes 4 and 2.5 becomes 2.
            Dim SaldoVacaciones As Integer = 0
            Dim PrestacionPeriodo As Integer = 0
            Dim DuracionPeriodo As Integer = 0
            Dim drAllRows() As DataRow

            ' When 20B is captured, its Cap2 and Cap3 end up reset to zero, because the two
            ' counters below stay at zero and are written back afterwards.
            If mCONCEPTOS_("20B").Capturado Then
                SaldoVacaciones = mCONCEPTOS_("20B").Cap1
            Else
                If mFINIQUITO_.PagaVac = "SI" Then
                    ' The filter is built by concatenating the worker key into the expression.
                    ' Only the first matching row is read, and no match leaves every value at
                    ' zero.
                    drAllRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO_.ClaveTrabajador & "'")
                    If drAllRows.Length > 0 Then
                        SaldoVacaciones = drAllRows(0)("SALDO")
                        PrestacionPeriodo = drAllRows(0)("PRESTACION")
                        DuracionPeriodo = drAllRows(0)("DURACION")
                        mCONCEPTOS_("20B").Cap1 = SaldoVacaciones
                        mCONCEPTOS_("20B").Cap2 = PrestacionPeriodo
                        mCONCEPTOS_("20B").Cap3 = DuracionPeriodo
                    End If
                End If
            End If

            ' All three Cap fields are rewritten unconditionally, so the concept always shows what
            ' was used to price it.
            mCONCEPTOS_.Item("20B").Cap1 = SaldoVacaciones
            mCONCEPTOS_.Item("20B").Cap2 = PrestacionPeriodo
            mCONCEPTOS_.Item("20B").Cap3 = DuracionPeriodo
            ' For example, a balance of 4 days at a wage of 400 gives 1600, all of it taxed.
            mCONCEPTOS_.Item("20B").Total = SaldoVacaciones * mTRABAJADOR_.SueldoDiario
            mCONCEPTOS_.Item("20B").Exento = 0
            mCONCEPTOS_.Item("20B").Gravado = mCONCEPTOS_.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional concept 21 routine.
    ''' p_20A_VacacionesProporcion must run first, because it may set 21's Capturado flag and Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Either a captured flag or a non-zero Cap3 selects the captured variant.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30, either captured, prorated by days worked this year minus certain
    ''' absences, or looked up for F09. It then splits the Total against an annual exempt limit of
    ''' 30 base days, minus what EX30 has already accumulated this year. It does not add to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADOR

        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            ' When captured, Cap1 and Cap2 are read as amounts, not day counts, with Cap1 taking
            ' priority.
            If mCONCEPTOS_.Item("30").Capturado Then
                If mCONCEPTOS_.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("30").Total = mCONCEPTOS_.Item("30").Cap1
                ElseIf mCONCEPTOS_.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("30").Total = mCONCEPTOS_.Item("30").Cap2
                Else
                    mCONCEPTOS_.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim dtAusentismos As DataTable

                    Dim Ausentismos As Integer
                    Dim SaldoAguinaldo As Double

                    Dim dblDiasAguinaldo As Double
                    Dim DIAS As Integer
                    Dim AguinaldoDiario As Double
                    Dim AguinaldoPeriodo As Double
                    Dim AguinaldoPago As Double

                    Dim StatementDT As String
                    Dim mDataRows() As DataRow
                    ' The year comes from the system clock, not from the termination date. The
                    ' 01/01 text parses to January 1 whether the culture reads the day or the
                    ' month first.
                    Dim FechaInicio As Date = "01/01/" & Date.Now.Year.ToString

                    ' A worker hired during the year is counted from the hire date instead of
                    ' January 1.
                    If FechaInicio <= mFINIQUITO.FechaIngreso Then
                        FechaInicio = mFINIQUITO.FechaIngreso
                    End If

                    ' Each matching absence row counts as one lost day. Only types F, P, X and S
                    ' count, and a missing table leaves the count at zero.
                    dtAusentismos = mTRABAJADOR_.GetAusentismos()
                    If Not dtAusentismos Is Nothing Then
                        StatementDT = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND " _
                                & "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " _
                                & "(tipo_ausentismo IN ('F','P','X','S'))"
                        mDataRows = dtAusentismos.Select(StatementDT)
                        SaldoAguinaldo = mDataRows.Length
                    End If

                    ' The span is inclusive, minus the absences. For example, January 1 to March
                    ' 31 of a non-leap year gives 90 days, and two absences leave 88.
                    DIAS = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1
                    DIAS -= SaldoAguinaldo

                    ' Continuing that example, an entitlement of 15 days gives 15/365*88 = 3.616
                    ' days, paid at a wage of 400 as 1446.58.
                    AguinaldoDiario = mTRABAJADOR_.PrestacionAguinaldo / 365
                    AguinaldoPeriodo = DIAS
                    AguinaldoPago = AguinaldoDiario * AguinaldoPeriodo * mTRABAJADOR_.SueldoDiario

                    ' Cap3 keeps the counted days and Cap1 keeps the earned days, so both can be
                    ' seen on the concept.
                    mCONCEPTOS_.Item("30").Cap3 = DIAS
                    mCONCEPTOS_.Item("30").Cap1 = AguinaldoDiario * AguinaldoPeriodo
                    mCONCEPTOS_.Item("30").Total = AguinaldoPago

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Years of service are rounded to the nearest year with a minimum of one,
                    ' exactly as in the F09 branch of p_20A_VacacionesProporcion.
                    Dim DIAS As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    DIAS = CInt(DIAS / 365)
                    DIAS = Convert.ToInt32(Decimal.Truncate(DIAS))

                    DIAS = IIf(DIAS <= 0, 1, DIAS)

                    Dim AguinaldoPeriodo As Integer = 0
                    ' AGUINALDO_DIF goes into an Integer, so a fractional table value is rounded.
                    ' DBNull gives zero, and an empty table throws, which is caught below.
                    Dim mDataTable As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DIAS)
                    If mDataTable IsNot Nothing Then
                        Dim mDataRow As DataRow = mDataTable.Rows(0)
                        AguinaldoPeriodo = IIf(Not (IsDBNull(mDataRow("AGUINALDO_DIF"))), (mDataRow("AGUINALDO_DIF")), (0))
                    End If
                    mCONCEPTOS_.Item("30").Cap1 = AguinaldoPeriodo
                    mCONCEPTOS_.Item("30").Total = AguinaldoPeriodo * mTRABAJADOR_.SueldoDiario

                End If
            End If

            Dim ImporteLimite As Double

            ' The annual limit is 30 days of the UMA or the minimum wage. For example, a base of
            ' 100 gives 3000.
            ImporteLimite = IIf(mCONCEPTOS_.Item("30").Exento_UMA, (gPARAMS02.UMA_Diario) * 30, (gPARAMS02.SalarioMinimoDf * 30))

            ' What was already exempted this year is subtracted, with a floor of zero. Using the
            ' same example, 1000 already exempt leaves 2000.
            ImporteLimite -= mANUALES.Item("EX30").AcumuladoAnual
            ImporteLimite = IIf(ImporteLimite < 0, 0, ImporteLimite)

            ' A Total above the limit is exempt only up to the limit. For example, 2500 against
            ' 2000 gives 2000 exempt and 500 taxed.
            If mCONCEPTOS_.Item("30").Total > ImporteLimite And _
                ImporteLimite > 0 Then
                mCONCEPTOS_.Item("EX30").Total = ImporteLimite
                mCONCEPTOS_.Item("30").Exento = ImporteLimite
                mCONCEPTOS_.Item("30").Gravado = mCONCEPTOS_.Item("30").Total - mCONCEPTOS_.Item("30").Exento
            ElseIf mCONCEPTOS_.Item("30").Total < ImporteLimite And _
                ImporteLimite > 0 Then
                ' A Total below a positive limit is fully exempt. A Total exactly equal to a
                ' positive limit matches no branch, so Exento, Gravado and EX30 keep their earlier
                ' values.
                mCONCEPTOS_.Item("EX30").Total = mCONCEPTOS_.Item("30").Total
                mCONCEPTOS_.Item("30").Exento = mCONCEPTOS_.Item("30").Total
                mCONCEPTOS_.Item("30").Gravado = mCONCEPTOS_.Item("30").Total - mCONCEPTOS_.Item("30").Exento
            ElseIf ImporteLimite = 0 Then
                ' With no limit left, the whole Total is taxed.
                mCONCEPTOS_.Item("EX30").Total = 0
                mCONCEPTOS_.Item("30").Exento = 0
                mCONCEPTOS_.Item("30").Gravado = mCONCEPTOS_.Item("30").Total - mCONCEPTOS_.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32 from captured values or from the first non-zero finiquito amount field. For
    ''' F05 the daily rate is the concept's own Cap3 instead of the wage. Exento and Gravado are
    ''' left to c_EXENTOS_INDEMNIZACION_, which runs later in the pipeline.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' The captured path applies only outside F05. A captured F05 entry falls through
                ' to the Cap3-based branch at the end.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        ' Cap1 is read as days at the wage, while Cap2 and Cap3 are direct
                        ' amounts; the first non-zero one wins.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' The first non-zero field is chosen, in the order AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. If all are zero, the
                    ' concept stays unchanged.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' For a direct amount, Cap1 is back-calculated as the equivalent number of
                        ' days. For example, 12000 at a wage of 400 gives 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Months are taken as 30 days each. For example, 3 months at a wage of 400
                        ' gives 90 days, or 36000.
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else

                    ' For F05, Cap3 must already hold the daily rate, since it is both the divisor
                    ' and the multiplier in this block.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' For example, 3 months with Cap3 at 500 gives 90 days, or 45000.
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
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
    ''' Computes concept 32A from years of service. Whenever the finiquito is F03 or the worker's
    ''' Antiguedad is at least 15, it overwrites the total with a formula. The whole result is
    ''' taxed, with Exento always set to zero.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim CuantoVale As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim NumeroAños As Double

            ' When captured, Cap1 gives the years and Cap2 gives the Total. The formula below can
            ' still replace that Total.
            If mCONCEPTOS.Item("32A").Capturado Then
                NumeroAños = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Years are days divided by 365. A fraction of 0.49 or more rounds up to the next
                ' year; otherwise the fractional value is kept, not truncated. For example, 1642
                ' days gives 4.4986, which becomes 5, while 1600 days stays at 4.383.
                NumeroAños = mFINIQUITO.AntiguedadDias
                NumeroAños /= 365
                If NumeroAños - Convert.ToDouble(Decimal.Truncate(NumeroAños)) >= 0.49 Then
                    NumeroAños = Decimal.Add(Decimal.Truncate(NumeroAños), 1)
                Else : NumeroAños = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            If NumeroAños > 0 Then
                ' Both conditions apply the same formula. When both hold, the second simply writes
                ' the same values again.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 becomes the years multiplied by the worker's Antiguedad times 365, and
                    ' Total pays that figure at the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = NumeroAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = NumeroAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            ' The exemption is always set to zero here, so the full Total is taxed.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 32B is set only from its captured Cap1. Otherwise it keeps whatever Total it already
    ''' had.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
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
    'Prima de antigüedad
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes concept 33 with the daily rate capped at twice the UMA or twice the minimum
        ' wage. The amount comes from a captured value, or from finiquito data for F03 or for
        ' workers with Antiguedad 15 or more. In every other case the Total is left unchanged.
        Try
            ' The reference value depends on whether AplicaUma is exactly "SI".
            Dim CuantoVale As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS

                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' A captured Cap1 is paid at the lower of the wage and twice the
                        ' reference. For example, a reference of 100 and a wage of 400 pay each
                        ' unit at 200.
                        If mTRABAJADOR.SueldoDiario > CuantoVale * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (CuantoVale * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    Dim Antiguedad As Double
                    Dim ImporteLimite As Double

                    ' The years come from the finiquito's Antiguedad, while the 15-year test below
                    ' reads the worker's Antiguedad.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        ' A fraction of 0.49 or more rounds up; otherwise the fraction is dropped.
                        ' This differs from p_32A, which keeps the fraction. For example, 7.6
                        ' becomes 8 and 7.3 becomes 7.
                        If Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If

                        ' Total is the capped rate times PrimaAntiguedad times the years. For
                        ' example, 200*12*8 gives 19200. Cap1 records PrimaAntiguedad.
                        If mTRABAJADOR.SueldoDiario > CuantoVale * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = ((CuantoVale * 2) * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                        End If
                    End If

                    ' When both F03 and the 15-year condition hold, this block recomputes the same
                    ' result.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        If Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If

                        If mTRABAJADOR.SueldoDiario > CuantoVale * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = ((CuantoVale * 2) * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds concept 40B to PGR1 as fully taxed, on every call. Without a capture it uses whatever
    ''' Total an earlier step left. In the pipeline p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and
    ''' replaces 40B's Total after this addition.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' The addition happens whether or not 40B was captured, so running this twice
                ' would count the amount twice.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 41A from captured Cap2, or from Cap1 when Cap2 is zero. It mirrors the amount
    ''' into 53E and adds the Total to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' 53E is written only when 41A is captured. Otherwise 53E keeps its earlier
                    ' value.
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
    ''' Pays captured concept 41C as Cap1 days at the wage and copies the amount into concept 40B.
    ''' It then adds 41C's Total to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                        ' This replaces the 40B Total. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs
                        ' earlier in the pipeline, so this copy is not added to PGR1 a second
                        ' time.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                    ' For example, Cap1 2 at a wage of 400 sets both 41C and 40B to 800, and PGR1
                    ' grows by 800.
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
    ''' Sets concept 44 as fully exempt, from a captured value or from saldo 54 plus the current
    ''' concept 42 amount. It assigns EX44 outright, so it has to run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    ' A captured amount is exempt in full, and EX44 starts from it.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without saldo 54, Total and Exento keep their earlier values, and concept 42
                    ' is then added on top of them.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total 'Si mostró ganas de ahorrar también es porque es el concepto EX44, este concepto se genera para irle restando cuando se paguen caja de ahorro y porcentaje de intereses de caja
                    .Exento += mCONCEPTOS.Item("42").Total 'Si mostró ganas de ahorrar también es porque es el concepto EX44, este concepto se genera para irle restando cuando se paguen caja de ahorro y porcentaje de intereses de caja
                    ' For example, saldo 5000 and concept 42 at 200 give 5200 in Total, Exento and
                    ' EX44.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same for concept 44A using saldo 54A, adding its exempt amount to EX44 instead of
    ''' replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    ' Adding rather than assigning makes EX44 the sum of 44 and 44A. Running this
                    ' twice would add 44A twice.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total 'Si mostró ganas de ahorrar también es porque es el concepto EX44, este concepto se genera para irle restando cuando se paguen caja de ahorro y porcentaje de intereses de caja
                    .Exento += mCONCEPTOS.Item("42").Total 'Si mostró ganas de ahorrar también es porque es el concepto EX44, este concepto se genera para irle restando cuando se paguen caja de ahorro y porcentaje de intereses de caja
                    ' For example, EX44 at 5200 from concept 44, plus saldo 54A 5000 and concept
                    ' 42 at 200, ends at 10400.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and mirrors it into concept 49. The exempt part goes onto 49 and EX49,
    ''' capped at one base day per day charged; 45's own Exento is not set.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO

        Try
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            Dim DiasCobrados As Integer
            Dim [Imports] As Double
            Dim Tasa As Double

            Dim dtMesAnt As DataTable
            Dim TrabajadorMesAnt As Double
            TrabajadorMesAnt = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)

            Dim dtMes As DataTable
            Dim TrabajadorMes As Double
            TrabajadorMes = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)

            ' DNOM is preferred whenever it is non-zero, and DVIG is used only when DNOM is zero.
            ' When both are zero the count stays at zero.
            If mCONCEPTOS_.Item("DVIG").Total <> 0 And mCONCEPTOS_.Item("DNOM").Total = 0 Then
                DiasCobrados = mCONCEPTOS_.Item("DVIG").Total
            ElseIf mCONCEPTOS_.Item("DVIG").Total = 0 And mCONCEPTOS_.Item("DNOM").Total <> 0 Then
                DiasCobrados = mCONCEPTOS_.Item("DNOM").Total
            ElseIf mCONCEPTOS_.Item("DVIG").Total <> 0 And mCONCEPTOS_.Item("DNOM").Total <> 0 Then
                DiasCobrados = mCONCEPTOS_.Item("DNOM").Total
            End If
            ' SEPD and DPEND are added on top. The count is an Integer, so fractional day totals
            ' are rounded.
            DiasCobrados = DiasCobrados + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total

            Dim tempImporte As Double
            ' The cap works out to one base day times the days charged. For example, a base of 100
            ' over 15 days gives 1500.
            tempImporte = IIf(mCONCEPTOS_.Item("45").Exento_UMA, (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf)) * 30
            [Imports] = (tempImporte / 30) * DiasCobrados

            Dim Importe As Double = 0
            mCONCEPTOS_.Item("45").Total = Importe
            ' A captured Cap1 is exempt in full.
            If mCONCEPTOS_.Item("45").Capturado Then
                Importe = mCONCEPTOS_.Item("45").Cap1
                mCONCEPTOS_.Item("45").Total = Importe
                mCONCEPTOS_.Item("49").Total = mCONCEPTOS_.Item("45").Total
                mCONCEPTOS_.Item("EX49").Total = Importe
                mCONCEPTOS_.Item("49").Exento = Importe
                mCONCEPTOS_.Item("49").Gravado = mCONCEPTOS_.Item("49").Total - mCONCEPTOS_.Item("49").Exento

            Else
                ' The rate depends only on whether TipoTrabajador starts with S.
                If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Tasa = gPARAMS02.ValesDespensaSp
                Else
                    Tasa = gPARAMS02.ValesDespensaCp
                End If

                ' For example, a wage of 400 over 15 days at a rate of 0.1 gives 600.
                Importe = mTRABAJADOR_.SueldoDiario * DiasCobrados * Tasa
                mCONCEPTOS_.Item("45").Total = Importe

                ' The exempt part is the lower of the amount and the cap. With a cap of 1500, 600
                ' is fully exempt; with a cap of 450, 450 is exempt and 150 is taxed.
                Dim eximir As Double = IIf(mCONCEPTOS_.Item("45").Total <= [Imports], mCONCEPTOS_.Item("45").Total, [Imports])

                mCONCEPTOS_.Item("49").Total = mCONCEPTOS_.Item("45").Total
                mCONCEPTOS_.Item("EX49").Total = eximir
                mCONCEPTOS_.Item("49").Exento = eximir
                mCONCEPTOS_.Item("49").Gravado = mCONCEPTOS_.Item("49").Total - mCONCEPTOS_.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 45A only when captured. The amount is either Cap2 directly, or a monthly Cap1
    ''' prorated by days and capped at 30 base days. It is fully taxed and added to PGR1, and
    ''' without a capture it ends at zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            ' Resetting first means a non-captured concept contributes nothing to PGR1.
            mCONCEPTOS_.Item("45A").Total = 0
            With mTRABAJADOR_
                .LoadKardexBasico()
            End With

            Dim NumeroDiasMes As Double
            Dim Dias As Double
            Dim NumeroDiasDelIMSS As Double


            ' The month length comes from the period's start date. It is used only for workers
            ' whose CategoriaFactor is not C.
            NumeroDiasMes = Date.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            ' The day count adds vacation, seventh-day and pending days to DVIG, subtracts
            ' absences and adds DIASO. It therefore depends on all of those being computed
            ' earlier, including DVAC from p_20A_VacacionesProporcion.
            Dias = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total
            Dias -= mCONCEPTOS_.Item("DAUS").Total
            Dias += mCONCEPTOS_.Item("DIASO").Total

            NumeroDiasDelIMSS = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual
            NumeroDiasDelIMSS -= mANUALES_.Item("DAUS").AcumuladoMensual
            NumeroDiasDelIMSS += mANUALES_.Item("DIASO").AcumuladoMensual

            Dim Importe As Double = 0
            Dim [Imports] As Double = 0
            Dim tempImporte As Double
            ' The cap is 30 days of the UMA or the minimum wage, rounded to a whole number, with
            ' ties going to even.
            tempImporte = IIf(mCONCEPTOS_.Item("45A").AplicaUma = "SI", (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf)) * 30

            tempImporte = Math.Round(tempImporte, 0)

            ' A captured Cap2 is used as is, without the cap.
            If mCONCEPTOS_.Item("45A").Capturado Then
                If mCONCEPTOS_.Item("45A").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("45A").Total = mCONCEPTOS_.Item("45A").Cap2
                Else
                    ' Category C prorates over a fixed 30 days. For example, Cap1 900 over 10 days
                    ' gives 300. Other categories use the real month length, so a 31-day month
                    ' gives 290.32.
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_.Item("45A").Total = (mCONCEPTOS_.Item("45A").Cap1 / 30) * Dias
                    Else
                        mCONCEPTOS_.Item("45A").Total = (mCONCEPTOS_.Item("45A").Cap1 / NumeroDiasMes) * Dias
                    End If

                    ' Only the prorated Cap1 amount is capped.
                    If mCONCEPTOS_.Item("45A").Total > tempImporte Then
                        mCONCEPTOS_.Item("45A").Total = tempImporte
                    End If
                End If
            End If

            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("45A").Total

            mCONCEPTOS_.Item("45A").Exento = 0
            mCONCEPTOS_.Item("45A").Gravado = mCONCEPTOS_.Item("45A").Total - mCONCEPTOS_.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    'SALDO CAJA AHORRO
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Takes concept 49Y from the first non-zero captured Cap. Otherwise it reads saldo 64,
            ' but only when a 49Y saldo entry exists; with no such entry the Total is left
            ' unchanged.
            With mCONCEPTOS.Item("49Y")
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
                    If Not mSALDOS.Item("49Y") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    'SALDO PORCENTAJE INTERESES DE CAJA
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Concept 49Z changes only when captured, taking the first non-zero Cap, or zero if
            ' all are zero.
            With mCONCEPTOS.Item("49Z")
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

#End Region

#Region "Deducciones Nomina"

    ''' <summary>
    ''' Delegates the whole deduction to CalculaISRFiniquitoIncisoC. It is Overridable, so a derived
    ''' class can replace the calculation. The pipeline calls it after the PGR1 and exempt totals
    ''' are built.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 takes its captured Cap1, or otherwise mirrors concept 45 with a floor of zero. It
    ''' must therefore run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 54B from a captured value, or from saldos 54 and 54A plus twice concept 42,
    ''' minus what 54B has already accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' The accumulated annual amount is subtracted so that only the part not yet returned
            ' is paid.
            Dim ValorExento As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Only saldo 54 is checked for existence, so a missing 54A entry throws
                        ' here; the handler below catches it and leaves the Total unchanged. For
                        ' example, 5000 + 5000 + 2*200 - 1000 gives 9400.
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - ValorExento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 58 from a captured Cap1, from the fixed CuotaSindicalMonto, or from
    ''' per-company formulas. It is recomputed only when DVIG is non-zero, and stays at zero
    ''' otherwise.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Importe As Double
                    Dim TempValor As Double
                    TempValor = IIf(.Item("58").AplicaUma = "SI", (gPARAMS02.UMA_Diario), (gPARAMS02.SalarioMinimoDf))
                    Importe = 0
                    ' Clearing the total first means every path that assigns nothing leaves the
                    ' concept at zero.
                    mCONCEPTOS.Item("58").Total = Importe
                    If mCONCEPTOS.Item("58").Capturado Then
                        Importe = mCONCEPTOS.Item("58").Cap1
                        mCONCEPTOS.Item("58").Total = Importe
                    Else
                        If .Item("DVIG").Total <> 0 Then
                            ' And binds tighter than Or. The fixed amount therefore applies either
                            ' to category S with a non-zero amount and a company outside the
                            ' listed keys, or to company 005 with a branch other than 005,
                            ' whatever the category.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And _
                                gPARAMS02.CuotaSindicalMonto <> 0 And _
                                (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And
                                mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                                mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And
                                mTRABAJADOR.ClaveCompania.Trim <> "009") Or
                                (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") _
                                Then
                                Importe = gPARAMS02.CuotaSindicalMonto
                                mCONCEPTOS.Item("58").Total = Importe
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    ' For company 003, the deduction is 3 percent of the wage per
                                    ' DNOM day. For example, 400*0.03*7 gives 84.
                                    Importe = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                                    mCONCEPTOS.Item("58").Total = Importe
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                    ' For company 009, it is twice the fixed amount minus the 58A
                                    ' amount already accumulated this month, not 58's. For
                                    ' example, 2*100 - 69 gives 131.
                                    Importe = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                                    mCONCEPTOS.Item("58").Total = Importe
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
    ''' For category S workers of companies 009 or 012 with at least one DNOM day, sets concept 58A
    ''' from a captured Cap1, or tops it up to 69 within the month.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        ' Outside these conditions, the concept's Total is left unchanged.
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                ' For example, 40 already deducted this month gives 29. At 69 or
                                ' more, the Total is left unchanged rather than zeroed.
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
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
    ''' Works like d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B, with a monthly ceiling of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                ' For example, 3 already deducted this month gives 2.
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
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
    ''' Sets concept 66 only when concept 56 has a non-zero Total this run. d_56_CreditoInfonavit
    ''' therefore runs first in the pipeline, and both calls are skipped when DVIG is zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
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
                                ' When every Cap is zero, the fallback assigns Cap1, which is
                                ' zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Tops the deduction up to PolizaSeguroInfonavit across the bimester.
                            ' For example, a policy of 250 with 100 already deducted gives 150.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral)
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
    ''' Concept 99 is set only from its captured Cap1. Otherwise it keeps its earlier Total.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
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

#End Region

#Region "Cálculos de Apoyo"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(
                                     ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            Dim Fecha_Inicial_ As Date
            Dim Fecha_Final_ As Date
            Dim Ausentismos As Integer = 0
            Dim dtAusentismos As DataTable
            Dim StatementDT As String
            Dim mDataRows() As DataRow

            With mTRABAJADOR_

                If mCONCEPTOS_.Item("DINCAP").Capturado Then
                    mCONCEPTOS_.Item("DINCAP").Total = mCONCEPTOS_.Item("DINCAP").Cap1
                Else
                    ' The value "A" uses the period's cut-off dates; any other value uses the
                    ' period's own dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha_Inicial_ = mPERIODO_.FechaCorteInicial
                        Fecha_Final_ = mPERIODO_.FechaCorteFinal
                    Else
                        Fecha_Inicial_ = mPERIODO_.FechaInicial
                        Fecha_Final_ = mPERIODO_.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts
                    ' from that date instead.
                    If .FechaUltimoMov >= Fecha_Inicial_ And .FechaUltimoMov <= Fecha_Final_ Then Fecha_Inicial_ = .FechaUltimoMov

                    dtAusentismos = mTRABAJADOR_.GetAusentismos()

                    If Not dtAusentismos Is Nothing Then
                        ' DataTable filter expressions expect date literals between # signs in
                        ' month/day/year order, hence the MM/dd/yyyy format. Each matching row
                        ' counts as one day, and a missing table gives zero.
                        StatementDT = "(fecha_ausentismo>=#" & Format(Fecha_Inicial_, "MM/dd/yyyy") & "#) AND " _
                                & "(fecha_ausentismo<=#" & Format(Fecha_Final_, "MM/dd/yyyy") & "#) AND " _
                                & "(tipo_ausentismo IN ('I'))"
                        mDataRows = dtAusentismos.Select(StatementDT)
                        Ausentismos = mDataRows.Length
                    End If
                    mCONCEPTOS_.Item("DINCAP").Total = Ausentismos
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF to a captured Cap1 or, only when PagoVigencia is "NO", to the number of rows for
    ''' this worker in the global gdtFALTAS table. In any other case DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(
                                     ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            Dim DiasFaltas As Integer = 0
            Dim strSelect As String
            Dim mDataRows() As DataRow
            Dim Fecha_Inicial_ As Date
            Dim Fecha_Final_ As Date

            With mTRABAJADOR_

                If mCONCEPTOS_.Item("DIASF").Capturado Then
                    mCONCEPTOS_.Item("DIASF").Total = mCONCEPTOS_.Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            Fecha_Inicial_ = mPERIODO_.FechaCorteInicial
                            Fecha_Final_ = mPERIODO_.FechaCorteFinal
                        Else
                            Fecha_Inicial_ = mPERIODO_.FechaInicial
                            Fecha_Final_ = mPERIODO_.FechaFinal
                        End If

                        If .FechaUltimoMov >= Fecha_Inicial_ And .FechaUltimoMov <= Fecha_Final_ Then Fecha_Inicial_ = .FechaUltimoMov

                        ' The count matches on the worker key in the cve146 column and uses every
                        ' matching row, with no date filter.
                        strSelect = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                        mDataRows = gdtFALTAS.Select(strSelect)
                        DiasFaltas = mDataRows.Length
                        ' For nómina type "1", the count is capped at 6. For example, 8 rows give
                        ' 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                            DiasFaltas = 6
                        End If
                        mCONCEPTOS_.Item("DIASF").Cap1 = DiasFaltas
                        mCONCEPTOS_.Item("DIASF").Total = DiasFaltas
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from a captured value, or from DiasTrabajados minus vacation days. Trusted workers
    ''' who are not of type SA are capped at 15 days in a month-end period, and the result is never
    ''' negative.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO

        Try


            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            With mCONCEPTOS_.Item("DVIG")
                ' A non-zero Cap1 counts as a capture even when Capturado is False.
                If .Cap1 <> 0 Or .Capturado Then
                    .Total = .Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If mTRABAJADOR_.TipoTrabajador.Trim <> "SA" And mPERIODO_.IsMesFin Then 'estoy usando la variable isMesFin porque para los CONFIANZA el periodo de pago es catorcenal
                            ' For example, a 15-day period with 16 days worked and 3 vacation days
                            ' gives 15 - 3 = 12.
                            If mPERIODO_.Dias >= 15 And mTRABAJADOR_.DiasTrabajados > 15 Then ' para los tarbajadores que se les paga descanso
                                .Total = 15 - mCONCEPTOS_.Item("DVAC").Total
                            Else
                                .Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total
                            End If
                        Else
                            .Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total
                        End If
                    Else
                        .Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total
                    End If
                End If

                ' Vacation days larger than the days worked would give a negative value, so it is
                ' clamped to zero.
                If .Total < 0 Then
                    .Total = 0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE within the period's cut-off dates into
    ''' DAUS, then subtracts them from DVIG with a floor of zero. DVIG must already be set, and
    ''' calling this twice would subtract twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            Dim dblDIASAUSENTISMOS As Integer

            Dim intMes, intYear As Integer
            Dim dtmFechaInicial, dtmFechaFinal As Date
            intMes = mPERIODO_.FechaCorteFinal.Month.ToString - 1
            intYear = mPERIODO_.FechaCorteFinal.Year.ToString
            If intMes <= 0 Then
                intMes = 12
                intYear -= 1
            End If
            dtmFechaInicial = "23" & "/" & intMes & "/" & intYear
            dtmFechaFinal = "22" & "/" & mPERIODO_.FechaCorteFinal.Month.ToString & "/" & mPERIODO_.FechaCorteFinal.Year.ToString

            Dim dtAusentismos As DataTable

            Dim StatementDT As String
            Dim mDataRows() As DataRow

            dtAusentismos = mTRABAJADOR_.GetAusentismos()
            If Not dtAusentismos Is Nothing Then
                ' The filter uses the period's cut-off dates in month/day/year literals. Each
                ' matching row counts as one day.
                StatementDT = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " _
                        & "(fecha_ausentismo<=#" & Format(mPERIODO_.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " _
                        & "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDataRows = dtAusentismos.Select(StatementDT)
                dblDIASAUSENTISMOS = mDataRows.Length
            End If

            mCONCEPTOS_.Item("DAUS").Total = 0

            ' DAUS is replaced, not accumulated, and stays zero when there is no absences table.
            mCONCEPTOS_.Item("DAUS").Total = dblDIASAUSENTISMOS

            ' For example, DVIG 12 with 3 absences leaves 9, and 14 absences leave 0.
            With mCONCEPTOS_.Item("DVIG")
                .Total -= mCONCEPTOS_.Item("DAUS").Total
                If .Total < 0 Then
                    .Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    'TOTAL DE NOMINA EN EFECTIVO
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            ' Sets TOTA as PERC minus DEDU rounded to whole units, and stores the rounding
            ' difference in REDO. REDO is then added to DEDU so that PERC minus DEDU equals TOTA
            ' exactly.
            mCONCEPTOS_.Item("TOTA").Total = mCONCEPTOS_.Item("PERC").Total - mCONCEPTOS_.Item("DEDU").Total

            Dim Total, Redondeo As Double
            ' Math.Round with zero decimals rounds halves to even. For example, 7655.5 becomes
            ' 7656 and 7654.5 becomes 7654.
            Total = Math.Round(mCONCEPTOS_.Item("TOTA").Total, 0)
            Redondeo = mCONCEPTOS_.Item("TOTA").Total - Total
            Redondeo = Math.Round(Redondeo, 2)
            mCONCEPTOS_.Item("REDO").Total = Redondeo
            mCONCEPTOS_.Item("TOTA").Total = Total

            ' For example, PERC 10000.40 and DEDU 2345.15 give 7655.25. TOTA becomes 7655, REDO
            ' 0.25 and DEDU 2345.40. When rounding goes up, REDO is negative and DEDU shrinks.
            mCONCEPTOS_.Item("DEDU").Total += mCONCEPTOS_.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to EXENTOS_INDEMNIZACION_G_. The pipeline calls it after concepts 32, 32A,
            ' 32B and 33 have their totals.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "calculo de nomina"
    '17/09/2022 Cambio de la logica en el proceso de calculo de finiquitos (indemnizacion cuando su tipo de finiquito es F05)

    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)
        ' Runs the full finiquito calculation for one worker in a fixed order: day counters,
        ' perceptions, perception totals, deductions, provisions and final totals. Each step reads
        ' what earlier steps wrote into mCONCEPTOS. An exception escaping any called method skips
        ' every remaining step and is reported below.
        Try

            ' Absence-type counters run first, and then DAUS, because the day-based perceptions
            ' later read them.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVAC is computed before DVIG and DNOM. p_20A_VacacionesProporcion overwrites DVAC
            ' again later in the run.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then  'Nomina Semanal y que no vayan a ser nominas de extra ordinarios, no tendria caso que se calculara el septimo dia en una nomina fuera de periodo
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            ' The "F" argument is passed to the shared routines that take it.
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

            ' Overtime runs after the day counters and before the concepts that add to PGR1 later
            ' on.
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

            ' Concept 19 is excluded for some workers by parameter lists and rest days inside its
            ' own method.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must come before concept 21, because it seeds 21's Cap1
            ' and Capturado and overwrites DVAC.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Concept 21 picks its captured or proportional variant based on what
            ' p_20A_VacacionesProporcion left.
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

            'Aguinaldo
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Indemnización
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after every indemnity concept (32, 32A, 32B, 33) has its Total.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is added to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ replaces 40B's
            ' Total.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' This overwrites 40B's Total with 41C's amount but does not add 40B to PGR1 again.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 45 must be set before d_53_VALES_DESPENSA_FIN mirrors it. 45A depends on
            ' DVAC, SEPD, DPEND, DAUS and DIASO from the earlier steps.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'SALDO INTERESES DE CAJA
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            'SALDO CAJA AHORRO TRABAJADOR
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The remaining perceptions are applied before the perception totals are built.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception, exempt and PGR1 totals are built before the deduction that depends on
            ' them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' LiqPrestamos is passed through to the saldos and deductions step.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' AplicaPagoSubs comes from the finiquito record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Runs after p_45_ValesDespensa_FIN, so concept 53 can mirror concept 45.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then ' 10/03/2020, no debe descontar infonavit si el trabajador no completó un mes
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            ' The INFONAVIT adjustment runs whether or not d_56_CreditoInfonavit ran.
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The three union-related deductions read DVIG, DNOM and this month's accumulations.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then ' 10/03/2020, no debe descontar infonavit si el trabajador no completó un mes
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            ' Fixed-adjustment steps close the deductions before the provisions are computed.
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions are computed after all perceptions and deductions.
            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception and deduction totals are rebuilt after the provisions, and the payment
            ' total is taken from them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Reports only exceptions that the called methods let escape. Values computed before
            ' the failure stay in mCONCEPTOS.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
