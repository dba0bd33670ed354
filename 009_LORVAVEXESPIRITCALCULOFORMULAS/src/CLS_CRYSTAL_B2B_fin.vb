' Computes a worker's leaving settlement: proportional vacation and year-end bonus up to
' FechaBaja, the vacation balance, indemnity and seniority items, savings-fund and voucher
' payouts, and settlement deductions. Most methods read captured inputs (Capturado, Cap1 to Cap3)
' from a concept collection keyed by code and write Total, Exento and Gravado back to it. Concepts
' pass values to one another through that shared collection, for example DVAC, 42, 45, EX10 and
' EX44. ProcesarCalculoFiniquito calls the steps in a fixed order, and many earnings steps add
' their taxed part into the running PGR1 total. Limits come from the global gPARAMS02, and each
' method here catches its own exceptions with a message box, so the run continues.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Imports System
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports MinetraCore.Helpers
Imports System.Data.SqlClient

''' <summary>
''' Adds settlement-specific steps to CLS_CRYSTAL_B2B, plus the ProcesarCalculoFiniquito driver that
''' runs them alongside the other payroll steps it calls. c_DINCAP_DiasIncapacidadEGFIN and
''' d_51_ISPT_ProyectaSUBSMen_FIN are Overridable, so a subclass can replace them and the driver
''' will then call the replacement.
''' </summary>
Public Class CLS_CRYSTAL_B2B_fin
    Inherits CLS_CRYSTAL_B2B

    Dim OPERACION As String

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18, and splits 10, 17 and 18 into exempt and taxed parts. The
    ''' three exemptions share one budget: 17's cap is reduced by EX10, and 18's cap is reduced by
    ''' EX10 and EX17, so the 10 → 17 → 18 order inside this method matters. Taxed parts are added
    ''' into PGR1, which is never reset here and keeps whatever earlier steps put in it.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoCT, ExentoCT2, ExentoCTT As Double
                    ' After this reset, an uncaptured 10 leaves its Total and EX10 at 0, so the
                    ' caps for 17 and 18 are not reduced by an older value.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0
                    ' _horas multiplies every cap in this method, including those for 17 and 18,
                    ' and depends only on 10's Cap1: it is 1 when Cap1 is below 9, otherwise 2.
                    ' Example: Cap1 4 gives 1, and Cap1 10 gives 2.
                    Dim _horas As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                    If .Item("10").Capturado Then

                        ' Cap1 is a quantity priced at SueldoDiario / 8 × 2 each, and Cap2 is a
                        ' ready amount. Only one of them may be nonzero; when both or neither are
                        ' set, Total stays at the 0 written above. Example: SueldoDiario 400 and
                        ' Cap1 3 give 400 / 8 = 50, × 2 = 100, × 3 = 300.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1

                        End If
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2

                        End If

                        ' The cap is the daily base chosen by Exento_UMA (UMA_Diario or
                        ' SalarioMinimoDf) × 5 × _horas. Example: base 250 with _horas 1 gives
                        ' 1250; with _horas 2 it gives 2500.
                        ExentoCT = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * _horas

                        ' At or below SalarioMinimoDf the whole amount is exempt, no cap applies
                        ' and nothing goes to PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else
                            ' Otherwise half the amount is exempt, limited to the cap, and the
                            ' rest is taxed into PGR1. Example with cap 1250: Total 300 gives 150
                            ' exempt and 150 taxed. Total 3000 gives a half of 1500, which is over
                            ' 1250, so 1250 is exempt and 1750 is taxed.
                            If (.Item("10").Total / 2) <= ExentoCT Then
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += .Item("10").Total / 2
                                .Item("10").Exento = (.Item("10").Total / 2)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            Else
                                .Item("EX10").Total = ExentoCT
                                .Item("PGR1").Total += (.Item("10").Total - ExentoCT)
                                .Item("10").Exento = ExentoCT
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            End If

                        End If


                    End If
                    ' 11 uses only Cap1, priced at SueldoDiario / 8 × 3 each. It is wholly taxed,
                    ' so its full Total goes into PGR1. Example: SueldoDiario 400 and Cap1 2 give
                    ' 50 × 3 × 2 = 300.
                    If .Item("11").Capturado Then
                        .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0

                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    End If



                    ' 17 prices Cap1 at SueldoDiario × 2 each, without the division used for 10;
                    ' Cap2 is a ready amount. 17's Total is not reset first, so setting both or
                    ' neither leaves its prior value.
                    If .Item("17").Capturado Then
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If


                        ' Same cap formula as for 10, and still driven by _horas from 10's Cap1.
                        ExentoCT2 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * _horas

                        ' At or below the minimum the whole amount is exempt, with no check of how
                        ' much of the budget EX10 already used.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            ' The exemption budget is shared: half of 17 plus what 10 already
                            ' exempted must fit in the cap. Example with cap 1250 and EX10 150: a
                            ' 17 Total of 2400 gives 1200 + 150 > 1250. So EX17 = 1250 − 150 =
                            ' 1100, and 2400 − 1100 = 1300 is taxed into PGR1.
                            If ((.Item("17").Total / 2) + .Item("EX10").Total) <= ExentoCT2 Then
                                .Item("EX17").Total = (.Item("17").Total / 2)
                                .Item("PGR1").Total += (.Item("17").Total / 2)
                                .Item("17").Exento = (.Item("17").Total / 2)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            Else
                                .Item("EX17").Total = ExentoCT2 - .Item("EX10").Total
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = ExentoCT2 - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            End If

                        End If


                    End If
                    ' 18 is priced and split like 17, but its budget is reduced by both EX10 and
                    ' EX17. EX17 is read as the collection holds it, because this method sets EX17
                    ' only when 17 is captured.
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                        End If
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        ExentoCTT = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * _horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else

                            ' Example continuing the one above: cap 1250 less EX10 150 and EX17
                            ' 1100 leaves 0. An 18 Total of 800 then fails the test (400 + 1250 >
                            ' 1250), so EX18 becomes 0 and all 800 is taxed into PGR1.
                            If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= ExentoCTT Then
                                .Item("EX18").Total = (.Item("18").Total / 2)
                                .Item("PGR1").Total += (.Item("18").Total / 2)
                                .Item("18").Exento = (.Item("18").Total / 2)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            Else

                                .Item("EX18").Total = ExentoCTT - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = ExentoCTT - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            End If

                        End If


                    End If

                End With

            End With

        Catch ex As Exception
            ' Errors are only shown to the user. The method then returns normally, and later steps
            ' see whatever values were set before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 from a count of units: Cap2 when nonzero, otherwise Cap1, with each unit
    ''' worth SueldoDiario × PrimaDominical. Each unit exempts up to one daily base (UMA_Diario or
    ''' SalarioMinimoDf, chosen by Exento_UMA), and the excess is taxed into PGR1. Only the Cap1
    ''' path applies the parameter exclusions and the rest-day check.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when either count is nonzero or the concept is flagged captured; with
                    ' both counts at 0 nothing is priced, even when captured.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim _ExentoPD2 As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give a
                            ' Total of 200. Base 250 × 2 = 500, so all 200 is exempt. With
                            ' SueldoDiario 1200 the Total is 600, and 100 is taxed.
                            If .Item("19").Total > _ExentoPD2 * .Item("19").Cap2 Then
                                .Item("EX19").Total = _ExentoPD2 * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - _ExentoPD2 * .Item("19").Cap2)
                                .Item("19").Exento = _ExentoPD2 * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' InStr looks for the trimmed worker value as a case-sensitive
                            ' substring of the parameter list. Any nonzero position counts as a
                            ' match: it clears Capturado and leaves without setting Total, so 19's
                            ' Total and EX19 keep their prior values.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim, CompareMethod.Binary) Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim, CompareMethod.Binary) Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim, CompareMethod.Binary) Then .Item("19").Capturado = False : Exit Function

                            ' A worker whose first or second rest day is DOMINGO gets no premium
                            ' on this path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim _ExentoPD As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Same split as in the Cap2 branch, with Cap1 as the unit count.
                            If .Item("19").Total > _ExentoPD * .Item("19").Cap1 Then
                                .Item("EX19").Total = _ExentoPD * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - _ExentoPD * .Item("19").Cap1)
                                .Item("19").Exento = _ExentoPD * .Item("19").Cap1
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
    ''' Produces proportional vacation pay (20A) by one of three paths: a captured amount, days
    ''' accrued since the last anniversary for settlements other than F09, or a table lookup by
    ''' years of service for F09. It then publishes the day count in DVAC. Unless 21 is already
    ''' captured or has a Cap3, it also hands the same days to 21 as captured, which makes
    ''' p_21_PRIMA_VACACIONAL_FIN_ take its captured path. It must therefore run before that method.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' Captured: Cap1 is a day count priced at SueldoDiario; otherwise Cap2 is a
                    ' ready amount. The whole Total is taxed into PGR1.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If

                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim nd As Integer

                        ' Clearing 21 on the computed paths lets the step after the If copy the
                        ' new day count into 21, unless 21.Cap3 is set.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim _DiasVacacionesAnteriores As Double = 0
                        Dim _strFechaUltimoAniversario As Date

                        ' fnUltimoAniversario receives the hire date. When the leaving date is
                        ' earlier than the result, the anniversary moves back one year, so the
                        ' span never starts after FechaBaja.
                        _strFechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < _strFechaUltimoAniversario Then _strFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, _strFechaUltimoAniversario)

                        ' The +1 counts both the anniversary and the leaving day.
                        nd = DateDiff(DateInterval.Day, _strFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1

                        ' Days accrue at PrestacionVacaciones per 365. Example:
                        ' PrestacionVacaciones 12 and nd 175 give 12 / 365 × 175 ≈ 5.753 days. At
                        ' SueldoDiario 400 that is ≈ 2301.37, which becomes Total and is added
                        ' wholly to PGR1.
                        Dim Factor As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        ' _DiasVacacionesAnteriores is 0, so the accrued days are only those of
                        ' the current anniversary year.
                        Dim tmp_dias As Double = _DiasVacacionesAnteriores

                        tmp_dias += (Factor * nd)

                        Dim val_vac As Double = (tmp_dias * mTRABAJADOR.SueldoDiario)
                        Dim val_prim_vac As Double = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        Dim nVal_proporcional1 As Double = val_vac + val_prim_vac
                        Dim Dias_vacaciones_fx As Double = (tmp_dias)

                        ' Cap1 keeps the fractional day count; it feeds DVAC and 21 below.
                        .Item("20A").Cap1 = tmp_dias
                        .Item("20A").Total = val_vac

                        .Item("PGR1").Total += val_vac
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim nd As Integer

                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        ' F09 ignores anniversaries and counts the whole service from hire to
                        ' leaving, both days included.
                        nd = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                        ' nd is an Integer, so the quotient is rounded to the nearest whole number
                        ' (halves to even) on assignment, and the Truncate that follows has
                        ' nothing left to cut. Example: 3467 days → 9.499 → 9, and 3470 days →
                        ' 9.507 → 10.
                        nd = (nd / 365)
                        nd = Convert.ToInt32(Decimal.Truncate(nd))
                        ' Service under half a year rounds to 0 and is raised to 1, so the lookup
                        ' always asks for at least one year.
                        nd = IIf(nd <= 0, 1, nd)


                        Dim iVacaciones As Double = 0
                        ' FactoresDiferentes is queried with the company key, "SAE", "SA" and the
                        ' year count, and only the first row is read. A table with no rows makes
                        ' Rows(0) throw; the Catch below reports it and leaves 20A as it was.
                        Dim DtTabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", nd)
                        If DtTabla IsNot Nothing Then
                            Dim DrFila As DataRow = DtTabla.Rows(0)
                            ' A null VACACIONES_DIF counts as 0 days.
                            iVacaciones = IIf(Not IsDBNull(DrFila("VACACIONES_DIF")), DrFila("VACACIONES_DIF"), 0)
                        End If

                        ' Unlike the other two paths, the F09 path does not add to PGR1.
                        .Item("20A").Cap1 = iVacaciones
                        .Item("20A").Total = (iVacaciones * mTRABAJADOR.SueldoDiario)
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                    ' DVAC is overwritten with this method's day count, whatever set it before.
                    ' p_45A_ComplementoVales_FIN_ later adds DVAC into its voucher days.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                    ' 21 receives the days only when it has no Cap3, no Cap1 and is not captured.
                    ' On the computed paths 21 was just cleared, so this holds whenever 21.Cap3 is
                    ' 0.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance (20B) at SueldoDiario per day, wholly taxed. The day
    ''' count is the captured Cap1 or, when PagaVac is "SI", the SALDO of the first
    ''' gdtVACACIONESSALDOS row for the worker; with neither, it is 0. Nothing is added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                ' The three values are Integers, so a fractional captured Cap1 or table value is
                ' rounded to a whole day before pricing.
                Dim _saldo As Integer = 0
                Dim _prestacion As Integer = 0
                Dim _duracion As Integer = 0
                If .Item("20B").Capturado Then
                    _saldo = .Item("20B").Cap1

                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        Dim drSaldoVacaciones() As DataRow
                        ' Single quotes in the key are doubled, so the key stays one literal
                        ' inside the Select filter.
                        drSaldoVacaciones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")

                        If drSaldoVacaciones.Length > 0 Then
                            _saldo = drSaldoVacaciones(0).Item("SALDO")
                            _prestacion = drSaldoVacaciones(0).Item("PRESTACION")
                            _duracion = drSaldoVacaciones(0).Item("DURACION")
                            .Item("20B").Cap1 = _saldo
                            .Item("20B").Cap2 = _prestacion
                            .Item("20B").Cap3 = _duracion

                        End If

                    End If

                End If
                ' These are written on every path. On the captured path Cap2 and Cap3 are reset to
                ' 0, and with no balance all three become 0 and Total becomes 0. Example: a
                ' balance of 6 at SueldoDiario 400 gives a Total of 2400.
                .Item("20B").Cap1 = _saldo
                .Item("20B").Cap2 = _prestacion
                .Item("20B").Cap3 = _duracion

                .Item("20B").Total = _saldo * mTRABAJADOR.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional calculation of 21. 21 counts as captured
    ''' when it is flagged or when Cap3 is nonzero; p_20A_VacacionesProporcion may already have set
    ''' the flag and Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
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
    ''' Computes the year-end bonus share (30) and its exemption. A captured input is an amount:
    ''' Cap1, else Cap2. Otherwise, for settlements other than F09, the entitled days accrue over
    ''' the year of leaving, less certain absences. F09 instead reads a day count from a table by
    ''' years of service. The exemption is 30 daily bases less what EX30 has already accumulated
    ''' this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As CLS_FINIQUITO)
        Dim _dias As Integer
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("30").Capturado Then
                        ' Unlike 20A, a captured Cap1 here is an amount, not a day count.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            Dim _strFecha1erEjercicio As Date
                            Dim _TotalAusentismosNoSumar As Integer
                            Dim dtTabla As DataTable
                            Dim _strFiltro As String

                            ' Day and month are both 01, so the implicit string-to-Date conversion
                            ' gives the first day of the year whatever day/month order the current
                            ' culture uses.
                            _strFecha1erEjercicio = ("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            ' Accrual starts on January 1 of the termination year, or on the
                            ' hire date when that is later.
                            If mFINIQUITO.FechaIngreso >= _strFecha1erEjercicio Then _strFecha1erEjercicio = mFINIQUITO.FechaIngreso

                            dtTabla = mTRABAJADOR.GetAusentismos

                            If dtTabla IsNot Nothing Then
                                ' Dates go between # in month/day/year form, which
                                ' DataTable.Select reads as date literals. Only absence types F,
                                ' P, X and S inside the accrual span reduce the days, and each row
                                ' counts as one day.
                                _strFiltro = "(fecha_ausentismo>=#" & Format(_strFecha1erEjercicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                ' Without an absence table the count stays 0 and no days are
                                ' removed.
                                _TotalAusentismosNoSumar = dtTabla.Select(_strFiltro).Length
                            End If

                            ' Example: endpoints 181 days apart give 182 days, and 2 matching
                            ' absences bring nd to 180.
                            Dim nd As Integer = DateDiff(DateInterval.Day, _strFecha1erEjercicio, mFINIQUITO.FechaBaja) + 1 - _TotalAusentismosNoSumar

                            ' Example: PrestacionAguinaldo 15 and 180 days give 15 / 365 × 180 ≈
                            ' 7.397 entitled days, stored in Cap1. At SueldoDiario 400 the Total
                            ' is ≈ 2958.90.
                            Dim Factor As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                            Dim tmp_dias As Integer = nd
                            Dim nVal_Aguinaldo As Double = (Factor * tmp_dias) * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap1 = (Factor * tmp_dias)
                            .Item("30").Total = nVal_Aguinaldo


                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            _dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            ' _dias is an Integer, so the quotient is rounded on assignment
                            ' (halves to even) before Truncate, as in p_20A_VacacionesProporcion,
                            ' and a result of 0 becomes 1.
                            _dias = (_dias / 365)
                            _dias = Convert.ToInt32(Decimal.Truncate(_dias))
                            _dias = IIf(_dias <= 0, 1, _dias)


                            ' iAguinaldo is an Integer, so a fractional AGUINALDO_DIF is rounded
                            ' to whole days before pricing. A null becomes 0, and an empty table
                            ' throws at Rows(0).
                            Dim iAguinaldo As Integer = 0
                            Dim DtTabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", _dias)
                            If DtTabla IsNot Nothing Then
                                Dim DrFila As DataRow = DtTabla.Rows(0)
                                iAguinaldo = IIf(Not IsDBNull(DrFila("AGUINALDO_DIF")), DrFila("AGUINALDO_DIF"), 0)
                            End If

                            .Item("30").Cap1 = iAguinaldo
                            .Item("30").Total = (iAguinaldo * mTRABAJADOR.SueldoDiario)
                        End If
                    End If

                    ' The yearly exemption is 30 daily bases, reduced by the EX30 accumulated so
                    ' far and floored at 0. Example: base 250 gives 7500; with 2000 accumulated,
                    ' 5500 remain. A Total of 8000 is then split into 5500 exempt and 2500 taxed.
                    Dim _Exento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    _Exento = _Exento - mANUALES.Item("EX30").AcumuladoAnual
                    _Exento = IIf(_Exento < 0, 0, _Exento)

                    ' After the floor, _Exento is never negative, so the three branches cover
                    ' every case. The taxed part is not added to PGR1 here.
                    If .Item("30").Total > _Exento And _Exento > 0 Then
                        .Item("EX30").Total = _Exento
                        .Item("30").Exento = _Exento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= _Exento And _Exento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf _Exento = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets indemnity concept 32's Cap1 (days) and Total; the exempt and taxed parts are left to
    ''' c_EXENTOS_INDEMNIZACION_, which the driver runs later. F05 skips the captured branch
    ''' entirely and prices days at 32's own Cap3 instead of SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS.Item("32")
                ' Captured, and not F05: the first nonzero of Cap1 (days × SueldoDiario), Cap2 or
                ' Cap3 (amounts) sets Total, and all zeros give 0.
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
                    ' Not captured: the first nonzero source wins, in this order. AntiguedadMonto
                    ' is a ready amount, with Cap1 back-computed as days; then IndemnizacionMeses
                    ' × 30 days; then IndeminizacionDias; then AntiguedadDias. Example:
                    ' IndemnizacionMeses 3 gives Cap1 90 and, at SueldoDiario 400, a Total of
                    ' 36000. When all four are 0, Cap1 and Total keep their prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' F05 uses the same order of sources, but the daily rate is Cap3, so Cap3 must
                    ' already hold a rate before this runs. Example: AntiguedadDias 45 and Cap3
                    ' 500 give a Total of 22500.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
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
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 32A from a year count. Captured: the years come from Cap1 and Total from Cap2.
    ''' Otherwise years = AntiguedadDias / 365, rounded up to the next whole year when the fraction
    ''' is at least 0.49 and kept fractional otherwise. For F03 settlements, or workers with an
    ''' Antiguedad of 15 or more, Cap1 and Total are then recomputed, replacing even captured
    ''' values.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim _salario_minimo As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Anios As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                Anios = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                Anios = mFINIQUITO.AntiguedadDias
                Anios = Anios / 365
                ' Examples: 3830 days → 10.493; the fraction 0.493 is at least 0.49, so the result
                ' is 11 years. 3800 days → 10.411, which is kept as 10.411.
                If Anios - Decimal.Truncate(Anios) >= 0.49 Then
                    Anios = (Decimal.Truncate(Anios) + 1)
                Else
                    Anios = (mFINIQUITO.AntiguedadDias / 365)
                End If
            End If


            ' Cap1 becomes years × Antiguedad × 365, and Total is that many days at SueldoDiario;
            ' with years at 0 or below, nothing is recomputed.
            If Anios > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = Anios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                ' Both conditions can hold; the second then writes the same values as the first.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = Anios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1


                End If
            End If
            ' Exento is set to 0 on every path, so the whole Total, captured or computed, is
            ' taxed.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 32B's Total; otherwise Total keeps its prior value. No
    ''' exempt/taxed split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seniority premium 33 with a daily basis capped at twice the base chosen by
    ''' AplicaUma: UMA_Diario when "SI", else SalarioMinimoDf. Captured: Cap1 units at that basis,
    ''' else Cap2 as an amount. Otherwise it is computed only for F03 settlements or workers whose
    ''' Antiguedad is 15 or more, as PrimaAntiguedad × rounded years × basis. With neither
    ''' condition, Cap1 and Total keep their prior values.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim _salario_minimo As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: base 250 caps the basis at 500. SueldoDiario 700 is priced at 500,
                    ' and SueldoDiario 400 at 400.
                    If mTRABAJADOR.SueldoDiario > (_salario_minimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (_salario_minimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                Dim cantidad As Double
                ' Years come from mFINIQUITO.Antiguedad, rounded up when the fraction is 0.49 or
                ' more and truncated below that. Example: 7.6 → 8 and 7.3 → 7. Then basis 500 ×
                ' PrimaAntiguedad 12 × 8 = 48000.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    cantidad = mFINIQUITO.Antiguedad
                    If cantidad - Decimal.Truncate(cantidad) >= 0.49 Then
                        cantidad = (Decimal.Truncate(cantidad) + 1)
                    Else
                        cantidad = (Decimal.Truncate(cantidad))
                    End If

                    If mTRABAJADOR.SueldoDiario > (_salario_minimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((_salario_minimo * 2) * mFINIQUITO.PrimaAntiguedad) * cantidad

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * cantidad

                    End If

                End If
                ' The 15-year test reads the worker's Antiguedad, while the years priced come from
                ' the settlement's Antiguedad. When both this test and F03 apply, the same values
                ' are written twice.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    cantidad = mFINIQUITO.Antiguedad
                    If cantidad - Decimal.Truncate(cantidad) >= 0.49 Then
                        cantidad = (Decimal.Truncate(cantidad) + 1)
                    Else
                        cantidad = (Decimal.Truncate(cantidad))
                    End If

                    If mTRABAJADOR.SueldoDiario > (_salario_minimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (_salario_minimo * 2) * mFINIQUITO.PrimaAntiguedad * cantidad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * cantidad
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles 40B: a captured Cap1 becomes Total. In either case the Total is added to PGR1 and
    ''' marked wholly taxed, and when 40B is not captured, whatever Total already holds is what gets
    ''' added. p_41C_PREMIO_ASISTENCIA_CC_FIN_, which the driver runs later, can overwrite 40B's
    ''' Total without adding it to PGR1 again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles 41A: a captured Cap2 wins over Cap1, and the captured Total is copied into 53E. The
    ''' Total, captured or prior, is added to PGR1 and is wholly taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles 41C as captured Cap1 days × SueldoDiario, mirrors that amount into 40B as wholly
    ''' taxed, and adds 41C's Total to PGR1. The copy in 40B is not added to PGR1 here, so PGR1
    ''' counts the amount once, through 41C.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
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
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker side of the savings fund (44), always wholly exempt. It assigns EX44
    ''' rather than adding to it, so it must run before p_44A_LiquidacionFondoAhorroEmpresa, which
    ''' adds the company side.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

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

                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Not captured: the 54 balance plus this run's 42 Total. Example: a balance of
                    ' 5000 and a 42 Total of 200 give Total and EX44 of 5200. Without a 54
                    ' balance, 42 is added onto whatever Total and Exento already held.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the fund (44A), built like 44 from the 54A balance plus this run's 42 Total.
    ''' It is wholly exempt and added to EX44. Example: EX44 of 5200 from 44 plus a 44A of 5200
    ''' gives EX44 of 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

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
                    mCONCEPTOS("EX44").Total += .Exento

                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices voucher concept 45 and mirrors it into 49 with its exempt part. Days are DNOM when
    ''' set, else DVIG, plus SEPD and DPEND. The exemption allows one daily base per day, and the
    ''' rate depends on whether TipoTrabajador starts with S.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dias As Integer
        Dim _ExentoVales As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim,
                                                                  mPERIODO.Ejercicio,
                                                                  mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim,
                                                                  mPERIODO.Ejercicio,
                                                                  mPERIODO.MesAcumula)

                        ' DNOM wins whenever it is nonzero, and DVIG is used only when DNOM is 0.
                        ' With both at 0, Dias stays 0.
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            Dias = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            Dias = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            Dias = .Item("DNOM").Total
                        End If

                        ' Dias is an Integer, so fractional day totals are rounded when summed in.
                        Dias += .Item("SEPD").Total + .Item("DPEND").Total

                        'Calculo de exento
                        _ExentoVales = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        ' Multiplying by 30 and then dividing by 30 leaves one daily base per day.
                        ' Example: base 250 and 15 days give 3750.
                        _ExentoVales /= 30
                        _ExentoVales *= Dias

                        Dim NMonto As Double = 0

                        .Item("45").Total = NMonto
                        ' A captured Cap1 is taken as the amount and is wholly exempt in 49,
                        ' without being compared to the cap.
                        If .Item("45").Capturado Then
                            NMonto = .Item("45").Cap1
                            .Item("45").Total = NMonto
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = NMonto
                            .Item("49").Exento = NMonto
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim _ValesSuel As Double
                            ' A TipoTrabajador starting with S uses ValesDespensaSp; any other
                            ' uses ValesDespensaCp. Example: SueldoDiario 400, 15 days and a rate
                            ' of 0.1 give 600, all exempt against a 3750 cap.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                _ValesSuel = gPARAMS02.ValesDespensaSp
                            Else
                                _ValesSuel = gPARAMS02.ValesDespensaCp
                            End If
                            NMonto = (mTRABAJADOR.SueldoDiario * Dias) * _ValesSuel
                            .Item("45").Total = NMonto

                            'Verificador del Exento
                            Dim ExentoVales As Double = IIf(.Item("45").Total <= _ExentoVales, .Item("45").Total, _ExentoVales)

                            ' 49 repeats 45's Total, with the exempt part capped at the day-based
                            ' limit and the rest taxed.
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ExentoVales
                            .Item("49").Exento = ExentoVales
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento


                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 45A from a day count built from this run's day concepts: DVIG + DVAC + SEPD + DPEND
    ''' − DAUS + DIASO. A captured Cap2 is a ready amount. Otherwise Cap1 is a monthly amount
    ''' prorated per 30 days and capped at 30 daily bases, rounded to a whole number. An uncaptured
    ''' 45A gives 0. The result is added to PGR1 and is wholly taxed.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Resetting first makes an uncaptured 45A contribute 0 to PGR1.
                        .Item("45A").Total = 0
                        mTRABAJADOR.LoadKardexBasico()

                        Dim _dias As Double

                        _dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                        Dim _dias_vales As Double

                        ' Reads DVAC as set by p_20A_VacacionesProporcion, so that method must run
                        ' earlier.
                        _dias_vales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        _dias_vales -= .Item("DAUS").Total
                        _dias_vales += .Item("DIASO").Total

                        Dim _dias_vales_anual As Double

                        _dias_vales_anual = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                        _dias_vales_anual -= mANUALES.Item("DAUS").AcumuladoMensual
                        _dias_vales_anual += mANUALES.Item("DIASO").AcumuladoMensual

                        Dim _exento As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        _exento = Math.Round(_exento, 0)

                        If .Item("45A").Capturado Then
                            If .Item("45A").Cap2 <> 0 Then
                                .Item("45A").Total = .Item("45A").Cap2
                            Else
                                ' Example: Cap1 3000 and 20 days give 3000 / 30 × 20 = 2000. With
                                ' base 250 the cap is 7500, so 2000 stands.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * _dias_vales
                                If .Item("45A").Total > _exento Then .Item("45A").Total = _exento
                            End If
                        End If

                        .Item("PGR1").Total += .Item("45A").Total
                        .Item("45A").Exento = 0
                        .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles 49Y from the first nonzero captured Cap1–Cap3 or, when not captured, from the 64
    ''' balance. With no 64 balance, Total keeps its prior value. No exempt split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)


        Try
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
                    If mSALDOS("64") IsNot Nothing Then
                        .Total = mSALDOS("64").Saldo

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only captured values set 49Z (the first nonzero of Cap1–Cap3, else 0); otherwise Total is
    ''' left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)


        Try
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the settlement's tax calculation to CalculaISRFiniquitoIncisoC, passing the
    ''' AplicaPagoSubs flag. The driver calls it after PERC, EXEN and PGR1 are totalled.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets deduction 53 from a captured Cap1, otherwise from 45's Total with negatives replaced by
    ''' 0. The driver runs it after p_45_ValesDespensa_FIN, so 45 is already priced.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 54B from the first nonzero captured Cap1–Cap3 or, when not captured, from the 54
    ''' and 54A fund balances.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim _Miscelaneos As CLS_CONCEPTO
        Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try


            ' The amount already accumulated in 54B this year is subtracted from the balances
            ' below.
            Dim _devPrestamos As Double = mANUALES.Item("54B").AcumuladoAnual

            _Miscelaneos = mCONCEPTOS.Item("54B")

            _mCONCEPTOS = mCONCEPTOS
            With _Miscelaneos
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
                    ' Without a 54 balance, Total keeps its prior value even when a 54A balance
                    ' exists.
                    If mSALDOS("54") IsNot Nothing Then
                        ' The returned fund is the worker and company balances (0 with no
                        ' company balance), plus this run's 42 contribution counted twice, less
                        ' what was already returned this year. For example, 5000 + 5000 + 2 ×
                        ' 200 − 0 = 10400.
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + _mCONCEPTOS.Item("42").Total * 2 - _devPrestamos
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 58. Total is reset to 0 first, so it stays 0 when no branch applies. A
    ''' captured Cap1 wins. Otherwise, with DVIG nonzero, it is either the flat CuotaSindicalMonto
    ''' or, for category S, SueldoDiario × 0.03 per day of DVIG + DPEND − DAUS.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    Dim _salario_minimo As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        If mCONCEPTOS.Item("DVIG").Total <> 0 Then

                            ' The flat amount applies when the category is S, the parameter is
                            ' nonzero and the company is outside the listed keys. It also applies,
                            ' for any category, when the company is 005 and the branch is not 005.
                            If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                                (.ClaveCompania.Trim <> "001" And
                                 .ClaveCompania.Trim <> "002" And
                                 .ClaveCompania.Trim <> "003" And
                                 .ClaveCompania.Trim <> "004" And
                                 .ClaveCompania.Trim <> "006" And
                                 .ClaveCompania.Trim <> "012" And
                                 .ClaveCompania.Trim <> "009")) _
                                 Or
                                 (.ClaveCompania.Trim = "005" And
                                  .ClaveSucursal.Trim <> "005") Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            ' Example: SueldoDiario 400 with DVIG 14, DPEND 1 and DAUS 1 gives 14
                            ' days × 12 = 168.
                            ElseIf .CategoriaFactor.Trim = "S" Then
                                Dim Dias As Double

                                Dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total

                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * Dias


                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58A applies only to companies 009 and 012, category S and at least one DNOM day. A
    ''' captured Cap1 wins; otherwise it tops up the month's accumulated amount to 69. Example: 40
    ''' already accumulated gives 29. At 69 or more, Total keeps its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1

                            Else
                                If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual

                                End If
                            End If

                        End If
                    End With


                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_, using concept 58B and a monthly target of 5.
    ''' Example: 2 accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1

                            Else
                                If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual

                                End If
                            End If

                        End If
                    End With


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deduction 66 is charged only when 56 has a nonzero Total this run; otherwise it is 0.
    ''' Captured: the first nonzero of Cap1–Cap3. Not captured: the amount still needed to reach
    ''' PolizaSeguroInfonavit in the bimonthly accumulation, or 0 once reached. Example: a policy of
    ''' 500 with 300 accumulated gives 200.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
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
                                ' With all three captured values at 0, this falls back to Cap1,
                                ' giving 0.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else

                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End If
                    Else
                        mCONCEPTOS.Item("66").Total = 0
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 99 is set only from a captured Cap1; otherwise it is left as it stands.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim dtAusent As DataTable
                        Dim _dAusentismosEnPeriodo As Integer = 0
                        Dim sFiltro As String

                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else

                            Dim d_inicio As Date
                            Dim d_final As Date

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                d_inicio = mPERIODO.FechaCorteInicial
                                d_final = mPERIODO.FechaCorteFinal
                            Else
                                d_inicio = mPERIODO.FechaInicial
                                d_final = mPERIODO.FechaFinal
                            End If

                            ' When the worker's last movement falls inside the window, counting
                            ' starts there, so absences before it are ignored.
                            If mTRABAJADOR.FechaUltimoMov >= d_inicio And mTRABAJADOR.FechaUltimoMov <= d_final Then
                                d_inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            dtAusent = mTRABAJADOR.GetAusentismos
                            If dtAusent IsNot Nothing Then

                                ' Dates are written month-first between #, the form
                                ' DataTable.Select parses, and both ends of the range are
                                ' included.
                                sFiltro = "(fecha_ausentismo>=#" & Format(d_inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(d_final, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('I'))"
                                Dim arrAusent() As DataRow

                                arrAusent = dtAusent.Select(sFiltro)

                                _dAusentismosEnPeriodo = arrAusent.Length

                            End If

                            .Item("DINCAP").Total = _dAusentismosEnPeriodo

                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF from a captured Cap1 or, only when PagoVigencia is "NO", from the number of
    ''' gdtFALTAS rows whose cve146 matches the worker key. With any other PagoVigencia and no
    ''' capture, DIASF keeps its prior value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim dias As Integer = 0
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim i_datefinal, i_datestart As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    i_datestart = mPERIODO.FechaCorteInicial
                                    i_datefinal = mPERIODO.FechaCorteFinal
                                Else
                                    i_datestart = mPERIODO.FechaInicial
                                    i_datefinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= i_datestart And mTRABAJADOR.FechaUltimoMov <= i_datefinal Then
                                    i_datestart = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Single quotes in the key are doubled so it stays one literal in
                                ' the filter.
                                Dim sFiltro As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                                dias = gdtFALTAS.Select(sFiltro).Length

                                ' Payroll type 1 is capped at 6 days. Example: 8 matching rows
                                ' give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                                    dias = 6
                                End If

                                .Item("DIASF").Cap1 = dias
                                .Item("DIASF").Total = dias

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG from a captured Cap1 (a nonzero Cap1 also counts as captured), or from
    ''' DiasTrabajados less DVAC, floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' With PagoConfianza on, the count is capped at 15 − DVAC for a worker
                            ' whose type is not SA, in a period flagged IsMesFin with at least 15
                            ' days, who worked more than 15 days. Example: 16 days worked with
                            ' DVAC 3 gives 12 instead of 13.
                            If gPARAMS02.PagoConfianza Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total
                                End If

                            Else
                                .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total

                            End If
                        End If

                        ' The floor stops a DVAC larger than the days worked from producing a
                        ' negative count.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, then subtracts that count from DVIG, floored at 0. Each call subtracts again, so it
    ''' must run once, after DVIG is set.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mTRABAJADOR
                With mCONCEPTOS

                    Dim _mes As Integer
                    Dim _ani As Integer
                    Dim _FechaCorteFinal As Date

                    Dim dtAusent As DataTable

                    Dim _i_DIAS_INC As Integer
                    Dim sFiltro As String

                    _mes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                    _ani = mPERIODO.FechaCorteFinal.Year.ToString

                    _FechaCorteFinal = Nothing

                    If _mes <= 0 Then
                        _mes = 12
                        _ani = _ani - 1
                    End If

                    _FechaCorteFinal = "23/" & _mes & "/" & _ani
                    _FechaCorteFinal = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString

                    dtAusent = mTRABAJADOR.GetAusentismos
                    ' Without an absence table, the count stays at its default of 0.
                    If dtAusent IsNot Nothing Then
                        sFiltro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        Dim arrAusent() As DataRow

                        arrAusent = dtAusent.Select(sFiltro)

                        _i_DIAS_INC = arrAusent.Length
                    End If

                    .Item("DAUS").Total = 0
                    .Item("DAUS").Total = _i_DIAS_INC


                    ' Example: DVIG 12 with 3 absence days gives 9; with 14 absence days DVIG
                    ' becomes 0, not −2.
                    .Item("DVIG").Total -= .Item("DAUS").Total
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay TOTA to whole units and moves the rounding difference into REDO and DEDU, so
    ''' PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim enteroT, redoT As Double
                ' Math.Round without a mode rounds halves to the even number. Example: 10234.56
                ' gives a TOTA of 10235 and a REDO of −0.44, and DEDU drops by 0.44.
                enteroT = Math.Round(.Item("TOTA").Total, 0)
                redoT = .Item("TOTA").Total - enteroT
                redoT = Math.Round(redoT, 2)
                .Item("REDO").Total = redoT
                .Item("TOTA").Total = enteroT
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_; the driver calls it after 32, 32A, 32B and 33 are
    ''' priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

#Region "   UTILERIAS"

    ''' <summary>
    ''' Runs the whole settlement for one worker by calling each step in a fixed order on the shared
    ''' collections. The order is day counts, earnings, savings and vouchers, then totals of
    ''' earnings, exempt and taxed parts, then tax and deductions, provisions and final totals.
    ''' Later steps read Totals written by earlier ones, so moving a call can change the results.
    ''' LiqPrestamos goes only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO,
                                        LiqPrestamos As Boolean)


        ' Day counts come first because several earnings steps below, such as the voucher steps,
        ' read DVIG, DVAC, DAUS, SEPD and DPEND.
        Try

            ' CALCULO ESTANDAR PARA NOMINA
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

            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' SEPD is computed only for SEMANAL periods whose TipoNomina is not 6; otherwise it
            ' keeps its prior value, which p_45 and p_45A add into their day counts.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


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
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_20A must come before p_21: it may mark 21 as captured and load its Cap1 with the
            ' vacation days, and it sets the DVAC that p_45A reads.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The indemnity items 32, 32A, 32B and 33 are priced before c_EXENTOS_INDEMNIZACION_,
            ' so it sees their Totals.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B adds 40B's Total into PGR1 before p_41C can overwrite that Total.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 42 is priced before 44 and 44A, which add its Total to their balances.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 44 assigns EX44 and 44A adds to it, so this order is required.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' 45 is priced here for d_53 to read later, and 45A uses the day concepts computed
            ' above.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Earnings, exempt totals and PGR1 are totalled only after every earnings step has
            ' added into them, and before the tax step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' Tax runs once the taxable base is complete; AplicaPagoSubs comes from the
            ' settlement.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_56 runs only when DVIG is positive; d_66 below has the same guard on top of its
            ' own check on 56.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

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
            ' PERC is totalled again after the deductions and provisions, followed by DEDU.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception that reaches here skips every remaining step. The methods defined in
            ' this class catch their own errors, so they do not reach this point.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try

    End Sub


#End Region

End Class
