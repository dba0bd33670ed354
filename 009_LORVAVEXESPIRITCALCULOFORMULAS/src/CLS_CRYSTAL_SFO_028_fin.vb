' Computes the pay settlement of a departing worker up to FechaBaja: day counters, regular and
' overtime pay, proportional vacation and year-end bonus, indemnity and seniority premiums,
' vouchers, union and housing deductions, net rounding and provisions. All methods share one
' concept collection keyed by code. Cap1 to Cap3 hold captured inputs, Capturado makes them win
' over computed values, and Total, Exento and Gravado hold the results. Many perceptions add their
' taxable part to PGR1 and their exempt part to a matching EX concept. ProcesarCalculoFiniquito
' fixes the call order, which matters because later steps read totals that earlier ones write.
' Each method here catches and only displays its own exceptions, so the sequence continues.
Option Explicit On

Imports MinetraLogic.CLS_BASE
Imports Procnasa.CLS_CONSULTA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Public Class CLS_CRYSTAL_SFO_028_fin
    Inherits CLS_CRYSTAL_SFO_028

    Dim OPERACION As String

    ''' <summary>
    ''' Prices overtime concepts 10 (double), 11 (triple), 17 and 18, and splits each into exempt
    ''' and taxable parts. Concepts 10, 17 and 18 share one exemption cap: 17 counts what EX10
    ''' already used, and 18 counts EX10 plus EX17. The order of the three blocks therefore cannot
    ''' change. The mCONCEPTOSHrs argument is not read here; every input comes from the concept
    ''' captures.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Clears 10, 11 and EX10 so a repeated run does not keep stale amounts. The totals
                ' of 17, 18, EX17 and EX18 are not cleared here, so they keep earlier values when
                ' their blocks do not assign them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim VecesEnUmaDiaria As Integer
                ' Decides whether the shared cap is doubled, based on concept 10's captured hours
                ' only, and applies it to 17 and 18 as well. For example, Cap1 = 6 gives 1 and
                ' Cap1 = 12 gives 2.
                VecesEnUmaDiaria = IIf(.Item("10").Cap1 < 9, 1, 2)


                If .Item("10").Capturado Then

                    ' Cap1 alone means hours: the hourly rate is SueldoDiario / 8, paid double.
                    ' For example, a 400 daily wage and 3 hours give 50 * 2 * 3 = 300. When Cap1
                    ' and Cap2 are both set, or both zero, neither branch runs and Total stays at
                    ' the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If

                    ' Cap2 alone is taken as a ready amount, with no rate applied.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    'Topes de hrs extras dobles
                    Dim TOPE_HE_DOBLES As Double
                    ' The cap is five days of either UMA_Diario or SalarioMinimoDf, chosen by the
                    ' concept's Exento_UMA flag, times the multiplier. For example, 100 * 5 * 1 =
                    ' 500.
                    TOPE_HE_DOBLES = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesEnUmaDiaria

                    ' A worker at or below the minimum-wage parameter has the whole amount exempt,
                    ' and nothing goes to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                    ElseIf (.Item("10").Total / 2) <= TOPE_HE_DOBLES Then 'si excento es igual o menor al tope
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                    Else
                        .Item("EX10").Total = TOPE_HE_DOBLES
                        .Item("PGR1").Total += (.Item("10").Total - TOPE_HE_DOBLES)
                        .Item("10").Exento = TOPE_HE_DOBLES
                    End If

                    ' In the low-wage branch Exento equals Total, so Gravado comes out as 0.
                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                End If


                If .Item("11").Capturado Then
                    ' Concept 11 is paid at three times the hourly rate and is fully taxable. For
                    ' example, 400 / 8 * 3 * 2 hours = 300, and all of it goes to PGR1.
                    .Item("11").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'hrs extras por turno de 18 a 21
                If .Item("17").Capturado Then


                    ' Unlike concept 10, the rate here is the full daily wage doubled per Cap1
                    ' unit, not an hourly rate. For example, 400 * 2 * 1 = 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim TOPE_HE_TRIPLES As Double
                    ' Same cap formula as concept 10, but using 17's own Exento_UMA flag. The
                    ' exemption test below subtracts what concept 10 already took.
                    TOPE_HE_TRIPLES = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesEnUmaDiaria

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= TOPE_HE_TRIPLES Then 'si excento es igual o menor al tope
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                    Else
                        .Item("EX17").Total = TOPE_HE_TRIPLES - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = TOPE_HE_TRIPLES - .Item("EX10").Total
                    End If

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End If


                'hrs extras por turno de 21 a 24
                If .Item("18").Capturado Then

                    ' Same pricing as 17: daily wage doubled per Cap1 unit, or Cap2 as a ready
                    ' amount.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim TOPE_HE_TRIPLES As Double
                    TOPE_HE_TRIPLES = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesEnUmaDiaria

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                    ElseIf ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= TOPE_HE_TRIPLES Then 'si excento es igual o menor al tope
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                    Else
                        ' The exempt part is whatever cap is left after EX10 and EX17, and the
                        ' rest of 18 goes to PGR1.
                        .Item("EX18").Total = TOPE_HE_TRIPLES - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = TOPE_HE_TRIPLES - .Item("EX10").Total - .Item("EX17").Total
                    End If

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End If

            End With

        Catch ex As Exception
            ' On any error the remaining overtime blocks are skipped and their concepts keep
            ' whatever was assigned before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium, concept 19. Cap2 is a captured count of Sundays that is paid without the
    ''' exclusion checks. Cap1 is a count that first passes the worker-type, department, position
    ''' and rest-day exclusions. Either count times the daily wage times the PrimaDominical rate
    ''' gives the amount. The exempt part is capped at one UMA or minimum-wage day per Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' The block is entered when either count is set or the concept is flagged as
                    ' captured. With Capturado set and both counts zero, neither inner branch runs
                    ' and nothing is computed.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                        If .Item("19").Cap2 <> 0 Then
                            ' For example, 2 Sundays * 400 * 0.25 = 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim Tope_Prima_Dominical As Double
                            Tope_Prima_Dominical = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap scales with the number of Sundays. With a base of 100 and 2
                            ' Sundays the cap is 200, so a Total of 200 is fully exempt. A Total
                            ' of 500 has 200 exempt and 300 added to PGR1.
                            If .Item("19").Total > (Tope_Prima_Dominical * .Item("19").Cap2) Then
                                .Item("EX19").Total = (Tope_Prima_Dominical * .Item("19").Cap2)
                                .Item("PGR1").Total += (.Item("19").Total - (Tope_Prima_Dominical * .Item("19").Cap2))
                                .Item("19").Exento = (Tope_Prima_Dominical * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' The exclusion lists are parameter strings checked with InStr, so a
                            ' match means the code appears anywhere inside the string, not as a
                            ' whole list entry. An excluded worker gets Capturado cleared, and the
                            ' function exits leaving 19's totals untouched.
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

                            ' A worker whose first or second rest day is the literal DOMINGO gets
                            ' no premium through the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same pricing and cap as the Cap2 branch, with Cap1 as the count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim Tope_Prima_Dominical As Double
                            Tope_Prima_Dominical = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (Tope_Prima_Dominical * .Item("19").Cap1) Then
                                .Item("EX19").Total = (Tope_Prima_Dominical * .Item("19").Cap1)
                                .Item("PGR1").Total += (.Item("19").Total - (Tope_Prima_Dominical * .Item("19").Cap1))
                                .Item("19").Exento = (Tope_Prima_Dominical * .Item("19").Cap1)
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
    ''' Proportional vacation pay, concept 20A. There are three paths: a captured value, an accrual
    ''' since the last work anniversary for every leave key except F09, and a days lookup for F09.
    ''' Afterwards DVAC is set to the vacation days. If the vacation-premium concept 21 has no days
    ''' of its own, it is primed with the same days so that p_21_PRIMA_VACACIONAL_FIN_ later takes
    ''' its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim PRESTACION_VACACIONES As Double
        Dim PRESTACION_PRIMA_VACACIONAL As Double
        Dim DiasTrabajados As Integer
        Dim VacacionesProporcionales As Double
        Dim ANTIGUEDAD As Double
        Dim Salario As Double

        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    If .Item("20A").Capturado = True Then

                        ' Captured Cap1 is days paid at the daily wage, otherwise Cap2 is a ready
                        ' amount. Either way the amount is fully taxable and added to PGR1.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        'Ponemos en ceros los dias por correcion ya que se agregaron anteriormnete.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False


                        Dim FechaUltimoAniversario As Date
                        Dim TotalAnterior As Double

                        ANTIGUEDAD = 0

                        ' The accrual window starts on the last anniversary of the hire date. If
                        ' the leave date falls before it, the window moves back one year. The day
                        ' count is inclusive, so an anniversary on the 1st of March and a leave
                        ' date on the 30th of April give 61 days.
                        FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                        DiasTrabajados = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja, , ) + 1

                        ' Daily accrual is the annual vacation entitlement spread over 365 days.
                        ' For example, 12 / 365 * 61 is about 2.005 days, and at a 400 wage this
                        ' is about 802.
                        PRESTACION_VACACIONES = mTRABAJADOR.PrestacionVacaciones / 365
                        ' ANTIGUEDAD is set to 0 above, so the proportional days start from zero
                        ' and come only from the accrual.
                        VacacionesProporcionales = ANTIGUEDAD
                        VacacionesProporcionales += PRESTACION_VACACIONES * DiasTrabajados

                        Salario = (VacacionesProporcionales * mTRABAJADOR.SueldoDiario)
                        TotalAnterior = .Item("20A").Total
                        PRESTACION_PRIMA_VACACIONAL = mTRABAJADOR.PrestacionPrimaVacacional / 100

                        ' Cap1 receives the fractional day count. It then feeds DVAC and, through
                        ' the block at the end, the days of concept 21.
                        .Item("20A").Cap1 = VacacionesProporcionales
                        .Item("20A").Total = Salario

                        ' This path adds to PGR1 in full. The F09 path below sets Gravado but does
                        ' not add to PGR1.
                        .Item("PGR1").Total += Salario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        'Ponemos en ceros los dias por correcion ya que se agregaron anteriormnete.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim Antig As Integer

                        ' Whole years of service: inclusive days integer-divided by 365, with
                        ' anything under a year raised to 1. For example, 800 days give 2, and 200
                        ' days give 0, which becomes 1.
                        Antig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, , ) + 1
                        Antig = Antig \ 365
                        Antig = Convert.ToInt32(System.Decimal.Truncate(Antig))
                        Antig = IIf(Antig <= 0, 1, Antig)

                        VacacionesProporcionales = 0
                        Dim dtDifVaca As DataTable
                        ' Looks up the days for these years through FactoresDiferentes and reads
                        ' VACACIONES_DIF from the first row, with a null read as 0. A returned
                        ' table with no rows makes Rows(0) throw. The Catch then skips the rest of
                        ' the method, including the DVAC update.
                        dtDifVaca = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antig)
                        If Not dtDifVaca Is Nothing Then
                            Dim drDifVaca As DataRow = dtDifVaca.Rows(0)
                            VacacionesProporcionales = IIf(IsDBNull(drDifVaca("VACACIONES_DIF")) = False, drDifVaca("VACACIONES_DIF"), 0)
                        End If


                        ' F09 pays the looked-up days at the daily wage as fully taxable.
                        .Item("20A").Cap1 = VacacionesProporcionales
                        .Item("20A").Total = VacacionesProporcionales * mTRABAJADOR.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                    'Siempre que se alteren las vacaciones en este concepto se garantiza que cambien DIASO y DVIG
                    mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1
                    'Verificacion de los dias capturados de la prima vacacional
                    If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        ' Both paths that are not captured cleared 21's Cap1 and Capturado above,
                        ' so they always reach this priming. After a captured 20A, concept 21
                        ' keeps whatever state it already had.
                        If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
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
    ''' Pays the outstanding vacation balance, concept 20B, at the daily wage. A captured Cap1 gives
    ''' the days. Otherwise, when PagaVac is SI, the worker's row in gdtVACACIONESSALDOS supplies
    ''' the balance, entitlement and duration. The amount is fully taxable but is not added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            With mCONCEPTOS
                Dim insaldo As Integer = 0
                Dim vac_ant As Integer = 0 'Antigua
                Dim vac_pre As Integer = 0 'Incremento
                Dim vac_sal As Integer = 0 'Total
                Dim drs As DataRow()

                If .Item("20B").Capturado Then
                    ' CInt rounds a fractional capture to the nearest integer, with halves going
                    ' to the even number, so 2.5 days become 2.
                    insaldo = CInt(.Item("20B").Cap1)
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the key stays a literal
                        ' in the DataTable filter. Only the first matching row is used.
                        drs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If drs.Length > 0 Then
                            insaldo = CInt(drs(0)("SALDO"))
                            vac_pre = CInt(drs(0)("PRESTACION"))
                            vac_ant = CInt(drs(0)("DURACION"))

                            .Item("20B").Cap1 = insaldo
                            .Item("20B").Cap2 = vac_pre
                            .Item("20B").Cap3 = vac_ant
                        End If
                    End If
                End If

                ' These assignments run on every path, so a captured run or a missing balance row
                ' leaves Cap2 and Cap3 at 0. Without a balance, Total becomes 0.
                .Item("20B").Cap1 = insaldo
                .Item("20B").Cap2 = vac_pre
                .Item("20B").Cap3 = vac_ant
                .Item("20B").Total = insaldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Vacation premium, concept 21. It takes the captured path when the concept is flagged or has
    ''' Cap3, and the proportional path otherwise. p_20A_VacacionesProporcion runs first in
    ''' ProcesarCalculoFiniquito and usually sets Capturado here with its own day count, so the
    ''' captured path is the common one.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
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
    ''' Year-end bonus, concept 30. A captured Cap1 or Cap2 is taken as an amount, which differs
    ''' from the computed path where Cap1 holds days. For keys other than F09, the days are prorated
    ''' from the start of the leave year, or the later hire date, to FechaBaja, minus certain
    ''' absences. F09 uses looked-up days. The exempt part is capped by 30 base days minus the
    ''' exempt bonus already accumulated this year. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim DiasTrabajados As Integer
        Dim AGUINALDO_FINI As Double
        Dim PrestacionXAnios As Integer
        Dim PRIMERO_DE_INGRESO As Date

        With mTRABAJADOR
            With mCONCEPTOS
                Try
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

                            ' The count starts on 1 January of the leave year (FechaBaja), or on the
                            ' hire date if that is later. Day and month are both 01, so the string
                            ' parses the same under any date order.
                            PRIMERO_DE_INGRESO = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            If mFINIQUITO.FechaIngreso >= PRIMERO_DE_INGRESO Then
                                PRIMERO_DE_INGRESO = mFINIQUITO.FechaIngreso
                            End If

                            Dim Dias As Integer
                            Dim dtAus As DataTable
                            Dim mSQL As String
                            ' Counts absences of types F, P, X and S inside the window. Dates are
                            ' written as #MM/dd/yyyy# literals because DataTable filter
                            ' expressions parse dates in that order. Rows are counted, not
                            ' distinct dates.
                            dtAus = mTRABAJADOR.GetAusentismos()
                            Dias = 0
                            If Not dtAus Is Nothing Then
                                mSQL = "(fecha_ausentismo>=#" & Format(PRIMERO_DE_INGRESO, "MM/dd/yyyy") & "#) AND " & _
                                       "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                       "(tipo_ausentismo IN ('F','P','X','S'))"
                                Dias = dtAus.Select(mSQL).Length
                            End If

                            ' The count is inclusive. For example, the 1st of January to the 31st
                            ' of March in a non-leap year is 90 days, and 5 absences leave 85.
                            ' With 15 days of entitlement that is 15 / 365 * 85, about 3.49 days,
                            ' and at a 400 wage about 1397.
                            DiasTrabajados = DateDiff(DateInterval.Day, PRIMERO_DE_INGRESO, mFINIQUITO.FechaBaja, , ) + 1
                            DiasTrabajados = DiasTrabajados - Dias
                            AGUINALDO_FINI = (mTRABAJADOR.PrestacionAguinaldo / 365)

                            .Item("30").Cap1 = AGUINALDO_FINI * DiasTrabajados
                            .Item("30").Total = AGUINALDO_FINI * DiasTrabajados * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim Antig As Integer

                            ' Same whole-year calculation as in p_20A, with a minimum of 1.
                            ' AGUINALDO_DIF is stored into an Integer, so a fractional value from
                            ' the table is rounded.
                            Antig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, , ) + 1
                            Antig = Antig \ 365
                            Antig = Convert.ToInt32(System.Decimal.Truncate(Antig))
                            Antig = IIf(Antig <= 0, 1, Antig)

                            PrestacionXAnios = 0


                            Dim dtDifVaca As DataTable
                            dtDifVaca = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antig)
                            If Not dtDifVaca Is Nothing Then
                                Dim drDifVaca As DataRow = dtDifVaca.Rows(0)
                                PrestacionXAnios = IIf(IsDBNull(drDifVaca("AGUINALDO_DIF")) = False, drDifVaca("AGUINALDO_DIF"), 0)
                            End If


                            .Item("30").Cap1 = PrestacionXAnios
                            .Item("30").Total = PrestacionXAnios * mTRABAJADOR.SueldoDiario

                        End If


                    End If


                    Dim Aguinaldo_Uma As Double
                    ' The cap is 30 days of the base chosen by Exento_UMA, minus EX30 already
                    ' accumulated for the year, and never below zero. For example, 3000 - 1000 =
                    ' 2000, so a Total of 2500 has 2000 exempt and 500 taxable.
                    Aguinaldo_Uma = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    'El exento de aguinaldo capturado manualmente se le resta al tope que ya hay.
                    Aguinaldo_Uma -= mANUALES.Item("EX30").AcumuladoAnual

                    Aguinaldo_Uma = IIf(Aguinaldo_Uma < 0, 0, Aguinaldo_Uma)

                    If .Item("30").Total > Aguinaldo_Uma And Aguinaldo_Uma > 0 Then
                        .Item("EX30").Total = Aguinaldo_Uma
                        .Item("30").Exento = Aguinaldo_Uma
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= Aguinaldo_Uma And Aguinaldo_Uma > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf Aguinaldo_Uma = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
                End Try

            End With
        End With
    End Function

    ''' <summary>
    ''' Indemnity, concept 32. When captured and not F05, Cap1 is days at the daily wage, otherwise
    ''' Cap2 or Cap3 is an amount. When not captured, and always under F05, the settlement fields
    ''' are tried in this order: AntiguedadMonto, IndemnizacionMeses * 30, IndeminizacionDias,
    ''' AntiguedadDias. The first nonzero one fixes Cap1 in days and the Total. For example, 3
    ''' months give Cap1 90 and a Total of 90 * 400 = 36000. Exento and Gravado are left to
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS.Item("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' If every settlement field is zero, nothing is assigned and the concept keeps
                    ' its earlier values.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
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
                        ' Under F05, Cap3 replaces the daily wage as the rate, and it also divides
                        ' the amount back into days. For example, Cap3 500 and 90 days give 45000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Indemnity of 20 days per year, concept 32A. The years of service come from a captured Cap1
    ''' (with Cap2 as the Total), or from AntiguedadDias / 365. A fraction of 0.49 or more rounds up
    ''' to the next whole year, and smaller fractions stay unrounded. For example, 1280 days give
    ''' 3.507, which becomes 4, while 1100 days stay 3.014. The amount is fully taxable and is not
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim AnosTrabajados As Double

        Try

            Dim UMA_SMDF As Double

            UMA_SMDF = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("32A").Capturado = True Then
                    AnosTrabajados = .Item("32A").Cap1
                    .Item("32A").Total = .Item("32A").Cap2
                Else
                    AnosTrabajados = mFINIQUITO.AntiguedadDias
                    AnosTrabajados = AnosTrabajados / 365
                    If AnosTrabajados - Convert.ToDouble(System.Decimal.Truncate(AnosTrabajados)) >= 0.49 Then
                        AnosTrabajados = Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(AnosTrabajados), 1))
                    Else
                        AnosTrabajados = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
            End With

            ' Under F03, or when the worker's Antiguedad is 15 or more, Cap1 and Total are
            ' recomputed and replace any captured values. Both conditions apply the same formula,
            ' so a worker meeting both gets the same result twice. Outside these cases the Total
            ' from the captured path or from earlier runs stays.
            If AnosTrabajados > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = AnosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    ' For example, 4 years with Antiguedad 15 give Cap1 = 4 * 15 * 365 = 21900,
                    ' and Total = SueldoDiario * 21900.
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = AnosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try


    End Function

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
    ''' Seniority premium, concept 33. The daily base is the wage, limited to twice UMA_Diario or
    ''' SalarioMinimoDf as chosen by AplicaUma. When captured, Cap1 is days at that limited base, or
    ''' Cap2 is an amount. When not captured, it is computed only under F03 or for Antiguedad 15 or
    ''' more, as base * PrimaAntiguedad * rounded years. Otherwise Total is left as it was.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            Dim UMA_SMDF As Double

            UMA_SMDF = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' For example, a base of 100 and a wage of 400 limit the rate to 200, so
                        ' Cap1 12 gives 2400. A wage of 150 would be used as is.
                        If mTRABAJADOR.SueldoDiario > UMA_SMDF * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (UMA_SMDF * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    Dim Antig As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        Antig = mFINIQUITO.Antiguedad
                        ' Years of service round up at a fraction of 0.49 or more and truncate
                        ' below it, so 5.6 becomes 6 and 5.3 becomes 5.
                        If (Antig - System.Decimal.Truncate(Antig)) >= 0.49 Then
                            Antig = System.Decimal.Add(System.Decimal.Truncate(Antig), 1)
                        Else
                            Antig = System.Decimal.Truncate(Antig)
                        End If

                        If mTRABAJADOR.SueldoDiario > UMA_SMDF * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' For example, a 200 limited base, 12 days per year and 6 years give
                            ' 14400. Cap1 records the days per year, not the total days.
                            .Item("33").Total = (UMA_SMDF * 2 * mFINIQUITO.PrimaAntiguedad * Antig)
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig)
                        End If

                    End If
                    ' Repeats the F03 calculation for long-serving workers, so a worker matching
                    ' both conditions gets the same values twice.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        Antig = mFINIQUITO.Antiguedad
                        If (Antig - System.Decimal.Truncate(Antig)) >= 0.49 Then
                            Antig = System.Decimal.Add(System.Decimal.Truncate(Antig), 1)
                        Else
                            Antig = System.Decimal.Truncate(Antig)
                        End If

                        If mTRABAJADOR.SueldoDiario > UMA_SMDF * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (UMA_SMDF * 2 * mFINIQUITO.PrimaAntiguedad * Antig)
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig)
                        End If

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality premium, concept 40B. A captured Cap1 replaces the Total. Whether captured or
    ''' not, the current Total is added to PGR1 as fully taxable, so an uncaptured run adds whatever
    ''' the earlier punctuality steps left in 40B.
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
    ''' Attendance premium, concept 41A. A captured Cap2 takes precedence over Cap1, and the amount
    ''' is mirrored into 53E. The PGR1 addition and the fully taxable split happen whether or not it
    ''' was captured.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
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
    ''' Attendance premium, concept 41C. When captured it is Cap1 days at the daily wage, is folded
    ''' into 40B as described below, and counts toward PGR1 through 41C. It is fully taxable.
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
                        ' Adds 41C to 40B. In ProcesarCalculoFiniquito p_40B has already run by
                        ' now, so a captured 40B is kept, and this amount reaches PGR1 only
                        ' through 41C below.
                        .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' Runs whether or not 41C was captured, so any Total it still holds reaches
                    ' PGR1.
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
    ''' Settles the worker's savings fund, concept 44, as fully exempt. A captured value is the
    ''' first nonzero of Cap1 to Cap3. Otherwise the amount is the balance of 54 plus this run's
    ''' contribution 42. EX44 is assigned, not added to, so 44 must run before 44A, which adds its
    ''' exempt part on top.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    ' When there is no 54 balance, 42 is added to whatever Total and Exento
                    ' already held.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same settlement for the employer side of the fund, using the 54A balance. Its exempt part is
    ''' added into EX44. For example, balances of 5000 and 5000 with a 42 of 200 give 5200 for each
    ''' concept and an EX44 of 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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

                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    If Not (mSALDOS.Item("54A") Is Nothing) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Food vouchers, concept 45, mirrored into 49 with its exempt part. The days are DNOM when
    ''' nonzero, else DVIG, plus SEPD and DPEND. The exemption cap is one base day, chosen by
    ''' Exento_UMA, per counted day. A captured Cap1 is an amount treated as fully exempt. Otherwise
    ''' the amount is wage * days * a percentage parameter, where worker types starting with S use
    ''' the Sp rate and all others use the Cp rate.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mPERIODO

                ' Both calls receive the worker key, the fiscal year and the accumulation month of
                ' the period.
                mTRABAJADOR.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, .Ejercicio, .MesAcumula)
                mTRABAJADOR.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, .Ejercicio, .MesAcumula)

            End With


            Dim DIAS_ACUMULADO As Integer

            With mTRABAJADOR

                With mCONCEPTOS

                    Dim TopeValesDespensa As Double

                    'DVIG
                    If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                        ' When DVIG and DNOM are both zero, no branch runs and the day count stays
                        ' at its default of 0.
                        DIAS_ACUMULADO = CInt(mCONCEPTOS.Item("DVIG").Total)
                    ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                        DIAS_ACUMULADO = CInt(mCONCEPTOS.Item("DNOM").Total)
                    ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                        DIAS_ACUMULADO = CInt(mCONCEPTOS.Item("DNOM").Total)
                    End If

                    ' The day count is an Integer, so fractional totals are rounded on assignment.
                    ' For example, DNOM 15 plus SEPD 2 plus DPEND 0 gives 17.
                    DIAS_ACUMULADO = DIAS_ACUMULADO + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                    TopeValesDespensa = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                    ' Multiplying by 30 and dividing by 30 cancel out, leaving one base day per
                    ' counted day. For example, 100 * 17 = 1700.
                    TopeValesDespensa = TopeValesDespensa / 30 * DIAS_ACUMULADO

                    Dim PorcentajeVales As Double = 0

                    .Item("45").Total = PorcentajeVales

                    If .Item("45").Capturado Then

                        PorcentajeVales = .Item("45").Cap1

                        .Item("45").Total = PorcentajeVales

                        .Item("49").Total = .Item("45").Total
                        .Item("EX49").Total = PorcentajeVales
                        .Item("49").Exento = PorcentajeVales
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    Else
                        Dim PorcVales As Double

                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            PorcVales = gPARAMS02.ValesDespensaSp
                        Else
                            PorcVales = gPARAMS02.ValesDespensaCp
                        End If

                        ' For example, 400 * 17 * 0.1 = 680. That is below a cap of 1700, so all
                        ' 680 is exempt.
                        PorcentajeVales = mTRABAJADOR.SueldoDiario * DIAS_ACUMULADO * PorcVales

                        .Item("45").Total = PorcentajeVales

                        Dim ExentoVales As Double
                        ExentoVales = IIf(.Item("45").Total <= TopeValesDespensa, .Item("45").Total, TopeValesDespensa)

                        ' Only 49 gets Exento and Gravado here. Concept 45 keeps just the amount,
                        ' which d_53_VALES_DESPENSA_FIN later copies into deduction 53.
                        .Item("49").Total = .Item("45").Total
                        .Item("EX49").Total = ExentoVales
                        .Item("49").Exento = ExentoVales
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Voucher complement, concept 45A, fully taxable and added to PGR1. It counts this run's days
    ''' (DVIG + DVAC + SEPD + DPEND - DAUS + DIASO) and the same days accumulated in earlier months
    ''' from the monthly figures of mANUALES. The cap is 30 base days rounded to a whole amount.
    ''' Only companies 004 (captured) and 006 (computed, category C) get a formula. For other
    ''' companies the Total stays at the 0 set here unless Cap2 is captured.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TOPE_COMP_VALES As Double
        Dim DIAS_ACUMULADO As Double
        Dim DIAS_ACUMULADO_MESES_ANTERIORES As Double
        Dim DIAS_ACUMULADO_TOTAL As Double

        Try

            With mCONCEPTOS

                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                Dim DiasTotalesMes As Double
                ' Days in the month of the period start date, for example 28 for a non-leap
                ' February. Used to prorate the monthly captured amount for companies other than
                ' category C.
                DiasTotalesMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                '###########DIAS DE LA QUINCENA######################################################
                DIAS_ACUMULADO = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DIAS_ACUMULADO -= .Item("DAUS").Total
                DIAS_ACUMULADO += .Item("DIASO").Total
                '###################### DIAS DE LA QUINCENA ###########################################################


                '###########DIAS ACUMULADOS DE OTROS MESES############################################
                DIAS_ACUMULADO_MESES_ANTERIORES = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DIAS_ACUMULADO_MESES_ANTERIORES -= mANUALES.Item("DAUS").AcumuladoMensual
                DIAS_ACUMULADO_MESES_ANTERIORES += mANUALES.Item("DIASO").AcumuladoMensual
                '###################### DIAS ACUMULADOS DE OTROS MESES ###########################################################

                DIAS_ACUMULADO_TOTAL = DIAS_ACUMULADO + DIAS_ACUMULADO_MESES_ANTERIORES

                TOPE_COMP_VALES = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' For example, 101.5 * 30 = 3045, which stays 3045 after rounding to whole units.
                TOPE_COMP_VALES = Math.Round(TOPE_COMP_VALES, 0)

                If .Item("45A").Capturado Then
                    ' A captured Cap2 is a ready amount and is not capped.
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            'Categoria C
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Category C prorates over a fixed 30 days. For example, 1500 / 30
                                ' * 15 = 750.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * DIAS_ACUMULADO
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / DiasTotalesMes) * DIAS_ACUMULADO
                            End If
                        End If

                        ' The cap applies only to this prorated path.
                        If .Item("45A").Total > TOPE_COMP_VALES Then .Item("45A").Total = TOPE_COMP_VALES
                    End If
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' Ten percent of the daily wage per day, counting earlier months too.
                            ' For example, 400 * 0.1 * 40 = 1600, below a cap of 3000.
                            .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * DIAS_ACUMULADO_TOTAL
                            If .Item("45A").Total > TOPE_COMP_VALES Then .Item("45A").Total = TOPE_COMP_VALES
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Settles the savings box, concept 49Y. A captured value is the first nonzero of Cap1 to Cap3.
    ''' Otherwise it is the balance of 64 when that balance exists, and it is left unchanged when it
    ''' does not. No exempt or taxable split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)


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
                    If Not (mSALDOS.Item("64") Is Nothing) Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Interest on the savings box, concept 49Z, is only ever taken from captures, as the first
    ''' nonzero of Cap1 to Cap3. Without a capture the Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)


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
                Else
                    'No calculamos monto, esto se tiene que introducir por NÓMINA.
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the income-tax calculation for the settlement to CalculaISRFiniquitoIncisoC,
    ''' passing the settlement's AplicaPagoSubs flag. It must run after PGR1 and the exempt totals
    ''' are complete, as ProcesarCalculoFiniquito ensures.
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
    ''' Deduction 53 recovers the voucher amount: a captured Cap1, or else the Total of 45 with
    ''' negatives floored to 0. It depends on p_45_ValesDespensa_FIN having run first.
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
    ''' Returns the savings fund, concept 54B. A captured value is the first nonzero of Cap1 to
    ''' Cap3. Otherwise it is the balances of 54 and 54A plus twice the contribution 42, minus what
    ''' 54B already paid this year. For example, 5000 + 5000 + 2 * 200 - 1000 = 9400. Only the 54
    ''' balance is checked for Nothing before reading.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim TOTAL_AÑO_54B_ANUAL As Double

        Try

            TOTAL_AÑO_54B_ANUAL = mANUALES.Item("54B").AcumuladoAnual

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
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - TOTAL_AÑO_54B_ANUAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union dues, concept 58, reset to 0 on every run. A captured Cap1 wins. Otherwise dues are
    ''' charged only when DVIG is nonzero, as a fixed parameter amount or as company-specific
    ''' formulas.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim UMA_SMDF As Double

            UMA_SMDF = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS

                .Item("58").Total = 0

                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1

                ElseIf .Item("DVIG").Total <> 0 Then

                    ' VB's And binds tighter than Or, so this reads (category S, a nonzero amount
                    ' and a company outside the listed codes) OR (company 005 at a branch other
                    ' than 005). The second alternative does not require category S or a nonzero
                    ' amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") _
                        Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 charges 3% of the daily wage per payroll day. For
                            ' example, 400 * 0.03 * 15 = 180.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' Company 009 charges twice the monthly amount, less what concept 58A
                            ' already accumulated this month. For example, 2 * 100 - 69 = 131.
                            .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual

                        End If

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Insurance deduction, concept 58A, only for companies 009 and 012, category S, with at least
    ''' one payroll day. A captured Cap1 wins. Otherwise the month is topped up to a total of 69: an
    ''' accumulated 40 gives 29. At 69 or more nothing is assigned and the Total keeps its earlier
    ''' value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 58A with a monthly total of 5. For example, an accumulated 2 gives 3,
    ''' and 5 or more leaves the Total unchanged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing insurance, concept 66, charged only when credit deduction 56 produced an amount this
    ''' run. A captured value is the first nonzero of Cap1 to Cap3, falling back to Cap1, which is
    ''' then 0. Otherwise the bimonthly amount is topped up to the PolizaSeguroInfonavit parameter.
    ''' For example, a parameter of 15 with 0 accumulated gives 15, and an accumulated 15 or more
    ''' gives 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mANUALES

                    If mCONCEPTOS.Item("56").Total <> 0 Then

                        If mCONCEPTOS.Item("66").Capturado Then

                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If
                        Else
                            If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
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
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overdraft deduction, concept 99, is only ever taken from the captured Cap1. Without a
    ''' capture the Total is untouched.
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
    ''' Counts sick-leave days, concept DINCAP, as absences of type I. The window is the cut-off
    ''' dates when TipoCorteIncapacidades is A, and the period dates otherwise. If the worker's last
    ''' movement falls inside it, the window starts there instead, so a window from day 1 to day 15
    ''' with a movement on day 10 counts days 10 to 15. A captured Cap1 wins.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim fec_in As Date, fec_fn As Date
                        Dim sql As String
                        Dim dta As DataTable
                        Dim numaus As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fec_in = .FechaCorteInicial
                                fec_fn = .FechaCorteFinal
                            Else
                                fec_in = .FechaInicial
                                fec_fn = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fec_in And mTRABAJADOR.FechaUltimoMov <= fec_fn Then
                                fec_in = mTRABAJADOR.FechaUltimoMov
                            End If

                            dta = mTRABAJADOR.GetAusentismos()

                            If Not (dta Is Nothing) Then
                                sql = "(fecha_ausentismo>=#" & Format(fec_in, "MM/dd/yyyy") & "#) AND " & _
                                        "(fecha_ausentismo<=#" & Format(fec_fn, "MM/dd/yyyy") & "#) AND " & _
                                        "(tipo_ausentismo IN ('I'))"
                                numaus = dta.Select(sql).Length
                            End If
                            mCONCEPTOS.Item("DINCAP").Total = numaus

                        End If
                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified-absence days, concept DIASF. A captured Cap1 wins. Otherwise, when PagoVigencia
    ''' is NO, the rows of gdtFALTAS whose cve146 equals the worker key are counted. Payroll type 1
    ''' is limited to 6, so 8 absences become 6. With any other PagoVigencia value and no capture,
    ''' the concept is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DIAS_FALTA As Integer

        Try

            Dim sql As String

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim fec_in As Date, fec_fn As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fec_in = mPERIODO.FechaCorteInicial
                                    fec_fn = mPERIODO.FechaCorteFinal
                                Else
                                    fec_in = mPERIODO.FechaInicial
                                    fec_fn = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fec_in And mTRABAJADOR.FechaUltimoMov <= fec_fn Then
                                    fec_in = mTRABAJADOR.FechaUltimoMov
                                End If

                                sql = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                                DIAS_FALTA = gdtFALTAS.Select(sql).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIAS_FALTA > 6 Then
                                    DIAS_FALTA = 6
                                End If
                                .Item("DIASF").Cap1 = DIAS_FALTA
                                .Item("DIASF").Total = DIAS_FALTA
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
    ''' Days worked, concept DVIG, net of vacation days. Cap1 &lt;&gt; Nothing is true for any
    ''' nonzero Cap1 because Nothing compares as 0 for numbers. The result is floored at 0.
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


                        If .Item("DVIG").Cap1 <> Nothing Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ElseIf gPARAMS02.PagoConfianza = True Then
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then

                                ' With PagoConfianza set, a worker type other than SA and a
                                ' month-end period, days are limited to 15 when both the period
                                ' length and the worked days exceed that. For example, 16 worked
                                ' days and DVAC 3 give 12.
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

                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE within the period's cut-off dates into
    ''' DAUS, and subtracts them from DVIG with a floor at 0. DVIG is reduced in place, so running
    ''' this again subtracts again.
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

                        Dim MesAnterior As Integer
                        Dim AnoAnterior As Integer
                        Dim FechaAnterior As Date
                        Dim FechaActual As Date
                        MesAnterior = CInt(.FechaCorteFinal.Month.ToString) - 1
                        AnoAnterior = CInt(.FechaCorteFinal.Year.ToString)

                        ' January wraps to December of the previous year.
                        If MesAnterior <= 0 Then
                            MesAnterior = 12
                            AnoAnterior = AnoAnterior - 1
                        End If

                        FechaAnterior = CDate("23/" & MesAnterior & "/" & AnoAnterior)
                        FechaActual = CDate("22/" & CStr(.FechaCorteFinal.Month.ToString) & "/" & CStr(.FechaCorteFinal.Year.ToString))

                        Dim mdtAus As DataTable
                        Dim mSQL As String
                        Dim numaus As Integer
                        mdtAus = mTRABAJADOR.GetAusentismos()

                        numaus = 0
                        If Not mdtAus Is Nothing Then
                            mSQL = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                        "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                        "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            numaus = mdtAus.Select(mSQL).Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = numaus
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
    ''' Net pay TOTA is perceptions minus deductions, rounded to whole units. The cents removed are
    ''' stored in REDO and added to the deductions, so PERC - DEDU equals the rounded TOTA again.
    ''' For example, 1234.56 becomes 1235 with REDO -0.44. Math.Round rounds halves to even, so
    ''' 1234.50 becomes 1234 with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total


                Dim TOTA_ENTERO As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim REDONDEO_TOTA As Double = .Item("TOTA").Total - TOTA_ENTERO
                REDONDEO_TOTA = Math.Round(REDONDEO_TOTA, 2)

                .Item("REDO").Total = REDONDEO_TOTA
                .Item("TOTA").Total = TOTA_ENTERO
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exempt and taxable split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. It must run after 32, 32A and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. First come the day counters. Then come ordinary
    ''' and variable perceptions, the settlement-specific concepts, the indemnity exemptions,
    ''' premiums, savings and vouchers. Perceptions and the taxable base are totalled before loans,
    ''' tax and deductions. Provisions follow, and totals are recomputed last. The F argument tells
    ''' shared methods they are in a settlement run. Everything sits in one Try, so an exception
    ''' that escapes a step skips every later step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        Try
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


            ' The seventh-day counter runs only for weekly payrolls whose payroll type is not 6.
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

            ' Overtime must run before the later steps that read PGR1. Its blocks fill EX10, EX17
            ' and EX18 in the order their shared cap requires.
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

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs after the ordinary vacation step and before p_21_PRIMA_VACACIONAL_FIN_. It
            ' overwrites DVAC and primes concept 21's days, and p_21 and the voucher complement
            ' read both.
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

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Placed after every indemnity concept (32, 32A, 32B, 33) so their final totals are
            ' split.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after p_40_PremioPuntualidad so a non-captured 40B adds what that step left in
            ' it.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Must follow p_40B_PREMIO_PUNTUALIDAD_A_FIN_, because it adds its amount onto 40B
            ' after 40B has already reached PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Vouchers run before the complement and well before d_53_VALES_DESPENSA_FIN, which
            ' copies 45 into a deduction.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions, exempt totals and the taxable base are totalled here, before the loan
            ' step and income tax that use them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Aqui va la liquidacion de prestamos
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Income tax follows the taxable base and can apply the subsidy according to the
            ' settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction runs only when days were worked. Concept 66 below
            ' depends on the 56 amount it produces.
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

            ' Perceptions and deductions are totalled again after the deductions and provisions,
            ' so the electronic payroll step and the later steps see final figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
