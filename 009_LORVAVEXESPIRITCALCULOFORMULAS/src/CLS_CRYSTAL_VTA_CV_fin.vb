' Computes a worker's settlement payroll. Each rule reads and writes records in one concept
' collection keyed by code strings such as "10", "EX10", "PGR1" or "DVIG". Captured inputs sit in
' Capturado and Cap1 to Cap3, and results go to Total, Exento and Gravado.
' ProcesarCalculoFiniquito runs the day counters first, then perceptions, exempt and taxable
' totals, deductions, provisions and net pay, so later rules read totals that earlier ones wrote
' (DVAC from p_20A, EX10 before 17 and 18, the running PGR1 sum). Limits and switches come from
' the shared gPARAMS02 object. Every method catches its own exceptions and shows a MessageBox, so
' a failing rule does not stop the rest of the run.
Imports Microsoft
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Public Class CLS_CRYSTAL_VTA_CV_fin
    Inherits CLS_CRYSTAL_VTA_CV
    Private OPERACION As String

#Region "PERCEPCIONES FINIQUITO"

    ''' <summary>
    ''' Prices overtime and holiday concepts 10, 11, 17 and 18, and splits each into exempt and
    ''' taxable parts. Concepts 10, 17 and 18 draw on one shared exempt limit, consumed in that
    ''' order. The taxable parts of every concept except 11's first pricing are added to the running
    ''' PGR1 total, so this must run before PGR1 is consumed.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim iMultiploDobles As Integer
                Dim dMontoDobles As Double
                Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                ' Concepts 10, 11 and EX10 start from zero on every call. If 10 is flagged but its
                ' Cap1/Cap2 combination matches neither pricing rule, its Total stays 0.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier comes only from concept 10's Cap1 and is reused for the limits of
                ' 17 and 18. Example: Cap1 = 10 gives 2, so the limit doubles. Cap1 = 8 gives 1.
                iMultiploDobles = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' The hourly rate is SueldoDiario / 8, paid double. Example: SueldoDiario 400
                    ' and Cap1 6 give 50 × 2 × 6 = 600. When both Cap1 and Cap2 are set, or both
                    ' are zero, neither branch runs.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (oTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The limit is five daily bases times the multiplier. The base is UMA_Diario
                    ' when the concept's Exento_UMA flag is set, otherwise SalarioMinimoDf.
                    ' Example: base 100 and multiplier 1 give 500.
                    dMontoDobles = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iMultiploDobles
                    ' A worker whose SueldoDiario is at or below SalarioMinimoDf has the whole
                    ' amount exempt, and nothing is added to PGR1.
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Half the amount is exempt when that half fits under the limit. Example:
                    ' Total 600 and limit 500 give 300 ≤ 500, so 300 is exempt and 300 is taxed.
                    ElseIf .Item("10").Total / 2 <= dMontoDobles Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = dMontoDobles
                        .Item("PGR1").Total += (.Item("10").Total - dMontoDobles)
                        .Item("10").Exento = dMontoDobles
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If

                ' Concept 11 is priced at three times the hourly rate and is always fully taxable.
                ' Example: SueldoDiario 400 and Cap1 2 give 50 × 3 × 2 = 300.
                If .Item("11").Capturado Then
                    .Item("11").Total = (oTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 multiplies SueldoDiario itself, not the hourly rate, by 2 and by
                ' Cap1. The limit is recomputed with 17's own Exento_UMA flag but with the
                ' multiplier taken from concept 10.
                If .Item("17").Capturado Then 'capturado
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = oTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    dMontoDobles = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iMultiploDobles
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' The limit is shared with concept 10: 17's exempt half plus what EX10 already
                    ' took must fit. Example: limit 500, EX10 300 and Total 300 give 150 + 300 =
                    ' 450, so 150 is exempt.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= dMontoDobles Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the room left after EX10 is exempt here. Example: limit 500, EX10
                        ' 300 and Total 600 give 300 + 300 > 500, so Exento = 200 and Gravado =
                        ' 400.
                        .Item("EX17").Total = dMontoDobles - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = dMontoDobles - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                If .Item("18").Capturado Then 'capturado
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = oTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    dMontoDobles = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iMultiploDobles
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ' Concept 18 shares the same limit, reduced by both EX10 and EX17, so p_10
                    ' must fill those first within this call.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= dMontoDobles Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The exempt part is whatever room remains after EX10 and EX17. Example:
                        ' limit 500, EX10 200, EX17 150 and Total 400 give 200 + 200 + 150 > 500,
                        ' so Exento = 150 and Gravado = 250.
                        .Item("EX18").Total = dMontoDobles - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = dMontoDobles - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the Sunday premium (concept 19) as days × SueldoDiario × gPARAMS02.PrimaDominical.
    ''' The exempt part is limited to one daily base per Sunday. A Cap2 count is used without any
    ''' exclusion checks. Only the Cap1 path first checks the worker's type, department, position
    ''' and rest days.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dMontoDomingo As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The rule runs when either count is set, even without the Capturado flag.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            dMontoDomingo = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt limit grows with the number of Sundays. Example: Cap2 2,
                            ' SueldoDiario 400 and PrimaDominical 0.25 give Total 200. With base
                            ' 80 the limit is 160, so 160 is exempt and 40 is added to PGR1. With
                            ' base 100 the whole 200 is exempt.
                            If .Item("19").Total > dMontoDomingo * .Item("19").Cap2 Then
                                .Item("EX19").Total = (dMontoDomingo * .Item("19").Cap2)
                                .Item("PGR1").Total += (.Item("19").Total - (dMontoDomingo * .Item("19").Cap2))
                                .Item("19").Exento = (dMontoDomingo * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are parameter strings searched with InStr, so a
                            ' match anywhere in the list text counts, not only a whole entry. Each
                            ' exclusion clears Capturado and leaves the method, keeping whatever
                            ' 19 and EX19 held before.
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
                            ' The rest-day test compares the trimmed Descanso1 and Descanso2
                            ' values exactly with "DOMINGO".
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same pricing and per-Sunday limit as the Cap2 path, using Cap1 as
                            ' the count of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            dMontoDomingo = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > dMontoDomingo * .Item("19").Cap1 Then
                                .Item("EX19").Total = dMontoDomingo * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - (dMontoDomingo * .Item("19").Cap1))
                                .Item("19").Exento = dMontoDomingo * .Item("19").Cap1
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
    ''' Sets proportional vacation days and pay (concept 20A), stores the days in DVAC, and seeds
    ''' concept 21's day count so that p_21 takes its captured path. Captured input wins. Otherwise
    ''' the settlement key chooses between accrual since the last anniversary and the table lookup
    ''' for "F09". ProcesarCalculoFiniquito calls this before p_20B and p_21, which depend on the 21
    ''' state set here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If oCONCEPTOS.Item("20A").Capturado Then
                ' A captured Cap1 is a day count priced at SueldoDiario. Otherwise Cap2 is taken
                ' as the amount, even when it is zero.
                If oCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("20A").Total = oCONCEPTOS.Item("20A").Cap1 * oTRABAJADOR.SueldoDiario

                Else
                    oCONCEPTOS.Item("20A").Total = oCONCEPTOS.Item("20A").Cap2
                End If
                oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("20A").Total
                oCONCEPTOS.Item("20A").Exento = 0
                oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
            Else
                ' Clearing 21 here lets the block at the end of this method refill 21's Cap1 with
                ' the days computed below. A 21 value that was captured earlier is discarded,
                ' although a nonzero Cap3 is kept.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim dbDiasVacacionesProporcionales As Double = 0
                    Dim dtInicioCalculoVacacionesPro As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If FechaBaja falls before the date fnUltimoAniversario returned, accrual
                    ' starts one year earlier, so the span never begins after the exit date.
                    If CDate(mFINIQUITO.FechaBaja) < CDate(dtInicioCalculoVacacionesPro) Then ''Si la fecha de salida se encuentra antes del aniversario en el año, significa que debemos de tomar el aniversario pasado para calcular las vacaciones
                        dtInicioCalculoVacacionesPro = DateAdd(DateInterval.Year, -1, dtInicioCalculoVacacionesPro)
                    End If
                    ' Both ends count. Example: start 1 January and exit 31 March of a non-leap
                    ' year give DateDiff 89 + 1 = 90 days.
                    Dim iDias As Integer = DateDiff(DateInterval.Day, dtInicioCalculoVacacionesPro, mFINIQUITO.FechaBaja) + 1 ''Validamos desde la Fecha de ingreso hasta la fecha de salida
                    ' Accrual is linear over 365 days. Example: PrestacionVacaciones 12 and 90
                    ' days give 12 / 365 × 90 ≈ 2.959 days, and at SueldoDiario 400 that is about
                    ' 1,183.56, all taxable and added to PGR1.
                    Dim dblValorXDia As Double = (oTRABAJADOR.PrestacionVacaciones / 365)
                    Dim dblDias As Double = dbDiasVacacionesProporcionales
                    dblDias += (dblValorXDia * iDias)

                    Dim dblTotalVacaciones As Double = dblDias * (oTRABAJADOR.SueldoDiario)
                    Dim dblPrimaVacacional As Double = oCONCEPTOS.Item("20A").Total * (oTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional day count, which later feeds DVAC and concept 21.
                    oCONCEPTOS.Item("20A").Cap1 = dblDias
                    oCONCEPTOS.Item("20A").Total = dblTotalVacaciones
                    oCONCEPTOS.Item("PGR1").Total += dblTotalVacaciones
                    oCONCEPTOS.Item("20A").Exento = 0
                    oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then ''-> PASE DE ULTIMO DIA DE VACACIONES, CALCULO ANUAL POR FACTORES
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim iAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1 ''Validamos desde la Fecha de ingreso hasta la fecha de salida
                    ' Integer division truncates to whole years: 547 and 548 days both give 1
                    ' year. Truncate on the next line only ever receives a whole number.
                    iAños = iAños \ 365
                    iAños = Convert.ToInt32(Decimal.Truncate(iAños))
                    ' Fewer than 365 days give 0 years, so at least one year is always looked
                    ' up.
                    iAños = IIf(iAños <= 0, 1, iAños)
                    Dim dblDias As Double = 0
                    ' The company key and the two fixed codes select the factor row, and iAños
                    ' picks the year.
                    Dim dtTotalDatos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iAños)
                    If dtTotalDatos IsNot Nothing Then
                        ' Only the first row is read. A table with no rows makes Rows(0) throw,
                        ' the Catch reports it, and 20A, DVAC and 21 are not updated. A DBNull
                        ' value gives 0 days.
                        Dim drDatosRegistros As DataRow = dtTotalDatos.Rows(0)
                        dblDias = IIf(Not IsDBNull(drDatosRegistros.Item("VACACIONES_DIF")), drDatosRegistros.Item("VACACIONES_DIF"), 0)
                    End If
                    oCONCEPTOS.Item("20A").Cap1 = dblDias
                    oCONCEPTOS.Item("20A").Total = dblDias * (oTRABAJADOR.SueldoDiario)
                    oCONCEPTOS.Item("20A").Exento = 0
                    oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
                End If
            End If

            ' DVAC always receives 20A's day count, including a captured Cap1. p_45A later adds
            ' DVAC into its day total.
            mCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("20A").Cap1
            ' Concept 21 is filled only when it has no Cap3 and is not flagged. It then gets the
            ' vacation days and is flagged, so p_21 takes the captured branch. Example: 2.959 days
            ' here become 21's Cap1.
            If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then '->CAPTURO DIAS PAGO DE VACACIONES
                    mCONCEPTOS.Item("21").Cap1 = oCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance (concept 20B) as balance days × SueldoDiario, all
    ''' taxable. The balance is the captured Cap1, or, when PagaVac is "SI", the worker's row in the
    ''' global gdtVACACIONESSALDOS table. With neither, the balance is 0 and the Total becomes 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        'Modificado para Finiquito de vacaciones
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mFINIQUITO
                        Dim rowSaldos() As DataRow
                        Dim iSALDO As Integer = 0
                        Dim iPRESTACION As Integer = 0
                        Dim iDURACION As Integer = 0

                        If mCONCEPTOS.Item("20B").Capturado Then
                            iSALDO = mCONCEPTOS.Item("20B").Cap1
                        ElseIf mFINIQUITO.PagaVac = "SI" Then
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter stays a valid string literal. Only the first matching row is
                            ' used.
                            rowSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                            If rowSaldos.Length > 0 Then
                                ' CInt rounds the stored values to whole numbers, and a DBNull in
                                ' any of the three columns throws into the Catch.
                                iSALDO = CInt(rowSaldos(0).Item("SALDO"))
                                iPRESTACION = CInt(rowSaldos(0).Item("PRESTACION"))
                                iDURACION = CInt(rowSaldos(0).Item("DURACION"))
                                mCONCEPTOS.Item("20B").Cap1 = iSALDO
                                mCONCEPTOS.Item("20B").Cap2 = iPRESTACION
                                mCONCEPTOS.Item("20B").Cap3 = iDURACION
                            End If
                        End If
                        ' Cap1 to Cap3 are always rewritten from the locals. With captured input,
                        ' Cap1 keeps the captured balance but Cap2 and Cap3 become 0.
                        mCONCEPTOS.Item("20B").Cap1 = iSALDO
                        mCONCEPTOS.Item("20B").Cap2 = iPRESTACION
                        mCONCEPTOS.Item("20B").Cap3 = iDURACION

                        mCONCEPTOS.Item("20B").Total = iSALDO * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20B").Exento = 0
                        mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the two prima vacacional calculations of the base class. A flagged 21 or a
    ''' nonzero Cap3 selects the captured variant. Because p_20A usually flags 21, the captured
    ''' variant is the normal path after p_20A has run.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("21").Capturado = True Or mCONCEPTOS.Item("21").Cap3 <> 0 Then  ''incidencia de bono viaja gratis
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus (concept 30) and its exempt part. The Total comes from captured
    ''' amounts, from days worked this year less certain absences, or, for "F09", from a factor
    ''' table. The exempt limit is thirty daily bases, reduced by exempt bonus already accumulated
    ''' in the year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPeriodo As CLS_PERIODO = mPERIODO
        Try


            If oCONCEPTOS.Item("30").Capturado Then

                ' Cap1 is an amount here, not a day count, and it takes priority over Cap2.
                If oCONCEPTOS.Item("30").Cap1 <> 0 Then
                    oCONCEPTOS.Item("30").Total = oCONCEPTOS.Item("30").Cap1
                ElseIf oCONCEPTOS.Item("30").Cap2 <> 0 Then
                    oCONCEPTOS.Item("30").Total = oCONCEPTOS.Item("30").Cap2
                Else
                    oCONCEPTOS.Item("30").Total = 0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year comes from FechaBaja, not from the system clock. Day and month are
                    ' both 01, so the string parses the same under day-first and month-first
                    ' cultures.
                    Dim dtInicioCalculoAguinaldoPro As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' Accrual starts on FechaIngreso when the worker joined during the exit year.
                    ' Example: joining 1 March and leaving in the same year start the count on 1
                    ' March.
                    If (CDate(mFINIQUITO.FechaIngreso) >= CDate(dtInicioCalculoAguinaldoPro)) Then '' la fecha de ingreso es mayor que el 1 de enero de este año
                        dtInicioCalculoAguinaldoPro = mFINIQUITO.FechaIngreso
                    End If
                    Dim dblDiasAusT As Integer
                    ' Absences are filtered with #MM/dd/yyyy# literals, the month-first form that
                    ' DataTable expressions read regardless of culture. If no absence table is
                    ' returned, the absence count stays 0.
                    Dim dataAuss As System.Data.DataTable = oTRABAJADOR.GetAusentismos()
                    Dim whereAusT As String
                    If dataAuss IsNot Nothing Then
                        whereAusT = "(fecha_ausentismo>=#" & Format(CDate(dtInicioCalculoAguinaldoPro), "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(CDate(mFINIQUITO.FechaBaja), "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dblDiasAusT = dataAuss.Select(whereAusT).Length
                    End If
                    ' Example: 1 January to 30 June of a non-leap year give 181 days. Less 3
                    ' absences that is 178. With PrestacionAguinaldo 15 that is 15 / 365 × 178 ≈
                    ' 7.315 days, and at SueldoDiario 400 about 2,926.03.
                    Dim iDiasAguinaldoV As Integer = DateDiff(DateInterval.Day, dtInicioCalculoAguinaldoPro, mFINIQUITO.FechaBaja) + 1 - dblDiasAusT ''Validamos desde la Fecha de ingreso o Primer dia del año hasta la fecha de salida
                    Dim dblValorXdiaAguinaldoV As Double = (oTRABAJADOR.PrestacionAguinaldo / 365)
                    Dim iDiasAguinaldo As Integer = iDiasAguinaldoV
                    Dim dblTotalAguinaldoV As Double = dblValorXdiaAguinaldoV * iDiasAguinaldo * oTRABAJADOR.SueldoDiario

                    ' Cap1 records the accrued days with fractions, so the Total equals Cap1 ×
                    ' SueldoDiario.
                    oCONCEPTOS.Item("30").Cap1 = dblValorXdiaAguinaldoV * iDiasAguinaldo
                    oCONCEPTOS.Item("30").Total = dblTotalAguinaldoV
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then ''-> CALCULO ANUAL POR FACTORES

                    Dim iAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1 ''Validamos desde la Fecha de ingreso hasta la fecha de salida
                    ' Same whole-year truncation as in p_20A: 548 days give 1 year.
                    iAños = iAños \ 365
                    iAños = Convert.ToInt32(Decimal.Truncate(iAños))
                    iAños = IIf(iAños <= 0, 1, iAños)
                    ' The factor is stored in an Integer, so a fractional AGUINALDO_DIF is rounded
                    ' before it is multiplied by SueldoDiario.
                    Dim dblDias As Integer = 0
                    Dim dtTotalDatos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iAños)
                    If dtTotalDatos IsNot Nothing Then
                        ' As in p_20A, an empty result table makes Rows(0) throw, the method stops
                        ' in the Catch, and the exempt split below is skipped.
                        Dim drDatosRegistros As DataRow = dtTotalDatos.Rows(0)
                        dblDias = IIf(Not IsDBNull(drDatosRegistros.Item("AGUINALDO_DIF")), drDatosRegistros.Item("AGUINALDO_DIF"), 0)
                    End If
                    oCONCEPTOS.Item("30").Cap1 = dblDias
                    oCONCEPTOS.Item("30").Total = dblDias * oTRABAJADOR.SueldoDiario
                End If
            End If


            ' The base is UMA_Diario when 30's Exento_UMA flag is set, otherwise SalarioMinimoDf.
            ' Example: base 100 gives a limit of 3,000.
            Dim dblAguinaldoExento As Double = IIf(oCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'Calculo de Aguinaldo: se descuenta el exento ya acumulado en el año
            dblAguinaldoExento -= mANUALES.Item("EX30").AcumuladoAnual
            ' The remaining limit cannot go negative. Example: 3,000 − 1,000 already exempt gives
            ' 2,000, so a Total of 2,500 splits into 2,000 exempt and 500 taxed.
            dblAguinaldoExento = IIf(dblAguinaldoExento < 0, 0, dblAguinaldoExento)


            ' Total above the cap gets the cap as exempt, Total at or below it is fully exempt,
            ' and a zero cap leaves everything taxable.
            If oCONCEPTOS.Item("30").Total > dblAguinaldoExento And dblAguinaldoExento > 0 Then
                oCONCEPTOS.Item("EX30").Total = dblAguinaldoExento
                oCONCEPTOS.Item("30").Exento = dblAguinaldoExento
                oCONCEPTOS.Item("30").Gravado = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("30").Exento
            ElseIf oCONCEPTOS.Item("30").Total <= dblAguinaldoExento And dblAguinaldoExento > 0 Then
                oCONCEPTOS.Item("EX30").Total = oCONCEPTOS.Item("30").Total
                oCONCEPTOS.Item("30").Exento = oCONCEPTOS.Item("30").Total
                oCONCEPTOS.Item("30").Gravado = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("30").Exento
            ElseIf dblAguinaldoExento = 0 Then
                oCONCEPTOS.Item("EX30").Total = 0
                oCONCEPTOS.Item("30").Exento = 0
                oCONCEPTOS.Item("30").Gravado = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the indemnity amount (concept 32) and a day count in Cap1. It leaves Exento and
    ''' Gravado untouched. Captured values are used unless the settlement key is "F05". Otherwise
    ''' the first nonzero settlement field wins, in this order: AntiguedadMonto, IndemnizacionMeses
    ''' × 30, IndeminizacionDias, AntiguedadDias.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")

                ' A flagged concept with key "F05" skips the captured values and goes to the "F05"
                ' branch below.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' A captured Cap1 is days at SueldoDiario, while Cap2 and Cap3 are taken as
                    ' amounts.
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
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' Example: IndemnizacionMeses 3 gives Cap1 90 days and Total 90 × 400 =
                        ' 36,000 at SueldoDiario 400. If all four fields are zero, Cap1 and Total
                        ' keep their previous values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario

                        End If
                    Else
                        ' For "F05" the daily rate comes from the concept's own Cap3 instead of
                        ' SueldoDiario, with the same priority of settlement fields. Example:
                        ' AntiguedadDias 60 and Cap3 350 give 21,000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias) * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias) * .Cap3

                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32A from a year count and the worker's Antiguedad. The amount is always
    ''' fully taxable. Captured input supplies the year count in Cap1 and the Total in Cap2. The
    ''' recalculation below runs when the key is "F03" or Antiguedad is at least 15, and it
    ''' overwrites even a captured Total.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim dblTopeExento As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim iCantidadXdia As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                iCantidadXdia = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Years are AntiguedadDias / 365. A fractional part of 0.49 or more rounds up, and
                ' anything smaller keeps the exact fraction without truncating. Example: 1,000
                ' days give 2.740, which becomes 3, and 900 days give 2.466, which stays 2.466.
                iCantidadXdia = mFINIQUITO.AntiguedadDias
                iCantidadXdia = iCantidadXdia / 365 ''Obtengo los años
                If (iCantidadXdia - CType(Decimal.Truncate(iCantidadXdia), Double)) >= 0.49 Then
                    iCantidadXdia = CType(Decimal.Truncate(iCantidadXdia) + 1, Double)
                Else
                    iCantidadXdia = (mFINIQUITO.AntiguedadDias / 365)
                End If

            End If

            ' A year count of zero or less skips the recalculation, so the Total keeps its
            ' captured or previous value.
            If iCantidadXdia > 0 Then  ''-> hay veces que no devuelve años y se marca con tiempo pero solo regresa 15 dias
                If mFINIQUITO.ClaveFiniquito = "F03" Then '- INDEMNIZACION CONSTITUCIONAL CON DEVOLUCION TOTAL DE PRIMA DOMINICAL
                    ' Cap1 becomes years × (Antiguedad × 365) and the Total becomes SueldoDiario ×
                    ' Cap1. Example: 3 years and Antiguedad 16 give 3 × 5,840 = 17,520. If both
                    ' conditions hold, the second block writes the same values again.
                    mCONCEPTOS.Item("32A").Cap1 = iCantidadXdia * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario) * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = iCantidadXdia * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario) * mCONCEPTOS.Item("32A").Cap1

                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies a captured Cap1 into concept 32B's Total. If the concept is not flagged, its Total is
    ''' left as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes the seniority premium (concept 33). The daily wage used is capped at twice the
    ''' base, which is UMA_Diario when AplicaUma is "SI", otherwise SalarioMinimoDf. Without
    ''' captured input, the Total is set only for key "F03" or when the worker's Antiguedad is at
    ''' least 15. In every other case it keeps its previous value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'Cambio 2 UMA's
            Dim dblTope As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: base 100 and SueldoDiario 400 give 400 > 200, so a Cap1 of 12 days
                    ' pays 12 × 200 = 2,400.
                    If mTRABAJADOR.SueldoDiario > (dblTope * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (dblTope * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then ''-> captura de primer cuatro años
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim iCantidadXdia As Double

                If mFINIQUITO.ClaveFiniquito = "F03" Then '- INDEMNIZACION CONSTITUCIONAL CON DEVOLUCION TOTAL DE PRIMA DOMINICAL
                    ' Years come from the settlement's Antiguedad. A fraction of 0.49 or more
                    ' rounds up, and a smaller one truncates, so 4.49 gives 5 and 4.48 gives 4.
                    iCantidadXdia = mFINIQUITO.Antiguedad
                    If (iCantidadXdia - CType(Decimal.Truncate(iCantidadXdia), Double)) >= 0.49 Then
                        iCantidadXdia = CType(Decimal.Truncate(iCantidadXdia) + 1, Double)
                    Else
                        iCantidadXdia = CType(Decimal.Truncate(iCantidadXdia), Double)
                    End If
                    If mTRABAJADOR.SueldoDiario > (dblTope * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total = capped wage × PrimaAntiguedad × rounded years. Example:
                        ' SueldoDiario 150 (under 200), PrimaAntiguedad 12 and 5 years give 9,000.
                        ' Cap1 stores PrimaAntiguedad.
                        mCONCEPTOS.Item("33").Total = (dblTope * 2) * (mFINIQUITO.PrimaAntiguedad) * iCantidadXdia
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * iCantidadXdia
                    End If
                End If
                ' The trigger reads the worker's Antiguedad, while the years still come from the
                ' settlement's Antiguedad. When both conditions hold, this block repeats the same
                ' result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    iCantidadXdia = mFINIQUITO.Antiguedad
                    If (iCantidadXdia - CType(Decimal.Truncate(iCantidadXdia), Double)) >= 0.49 Then
                        iCantidadXdia = CType(Decimal.Truncate(iCantidadXdia) + 1, Double)
                    Else
                        iCantidadXdia = CType(Decimal.Truncate(iCantidadXdia), Double)
                    End If
                    If mTRABAJADOR.SueldoDiario > (dblTope * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (dblTope * 2) * (mFINIQUITO.PrimaAntiguedad) * iCantidadXdia
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * iCantidadXdia
                    End If
                End If


            End If



        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into concept 40B. Whatever Total 40B holds, whether captured or left
    ''' by an earlier step, is then added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Uses a captured Cap2 amount in preference to Cap1 for concept 41A, and copies the result
    ''' into 53E. The Total is always added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total  '' para el informe de premio_asistencia de finiquitos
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
    ''' Prices concept 41C as Cap1 days × SueldoDiario and writes the same amount into 40B.
    ''' ProcesarCalculoFiniquito calls this after p_40B, so the 40B value written here is not added
    ''' to PGR1 by p_40B. Only 41C's own Total is added below.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41C").Capturado Then
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDUCCIONES FINIQUITO"


    ''' <summary>
    ''' Settles the worker's savings fund (concept 44) as a fully exempt amount and sets EX44 with a
    ''' plain assignment. p_44A adds to EX44, so p_44 must run first for the sum to be complete.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' With captured input, the first nonzero of Cap1, Cap2 and Cap3 is the amount.
                    ' If all are zero, the amount is 0.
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
                    ' Without a balance for key "54", Total and Exento keep their previous values
                    ' before concept 42 is added. Example: balance 5,000 and 42 Total 200 give
                    ' 5,200, all exempt.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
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
    ''' Same rules as p_44, for the company side: the balance comes from key "54A", concept 42 is
    ''' added again, and the exempt amount is accumulated into EX44 on top of p_44's value.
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
                    If Not mSALDOS.Item("54A") Is Nothing Then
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
    ''' Prices grocery vouchers (concept 45) and mirrors them into concept 49, which carries the
    ''' exempt/taxable split. The exempt limit is one daily base per paid day. Captured Cap1 amounts
    ''' are fully exempt. Otherwise the amount is SueldoDiario × days × a voucher factor chosen by
    ''' worker type.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTraba As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTRABAJADOR.Clave.Trim, oPeriodo.Ejercicio, oPeriodo.MesAcumula)
            Dim oTrabaMesActual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTRABAJADOR.Clave.Trim, oPeriodo.Ejercicio, oPeriodo.MesAcumula)
            ''calcula los días laborados del período anterior si trae vigencia
            Dim iDiasVig As Integer
            ' Paid days come from DNOM whenever it is nonzero, else from DVIG. When both are zero
            ' the count is 0 before SEPD and DPEND are added. The Integer variable rounds any
            ' fractional day totals.
            If oCONCEPTOS.Item("DVIG").Total <> 0 And oCONCEPTOS.Item("DNOM").Total = 0 Then
                iDiasVig = oCONCEPTOS.Item("DVIG").Total
            ElseIf oCONCEPTOS.Item("DVIG").Total = 0 And oCONCEPTOS.Item("DNOM").Total <> 0 Then
                iDiasVig = oCONCEPTOS.Item("DNOM").Total
            ElseIf oCONCEPTOS.Item("DVIG").Total <> 0 And oCONCEPTOS.Item("DNOM").Total <> 0 Then
                iDiasVig = oCONCEPTOS.Item("DNOM").Total
            End If
            iDiasVig += oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DPEND").Total

            ' Multiplying by 30 and dividing by 30 cancel, leaving base × days. Example: base 100
            ' and 15 days give a limit of 1,500.
            Dim dblVales As Double = IIf(oCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            dblVales /= 30
            dblVales *= iDiasVig

            Dim dblMontoAsignado As Double = 0
            oCONCEPTOS.Item("45").Total = dblMontoAsignado

            If oCONCEPTOS.Item("45").Capturado Then
                dblMontoAsignado = oCONCEPTOS.Item("45").Cap1
                oCONCEPTOS.Item("45").Total = dblMontoAsignado
                oCONCEPTOS.Item("49").Total = oCONCEPTOS.Item("45").Total
                oCONCEPTOS.Item("EX49").Total = dblMontoAsignado '' cambio para calculo finiquitos F01, no podria ser el monto del saldo asignado por estado
                oCONCEPTOS.Item("49").Exento = dblMontoAsignado
                oCONCEPTOS.Item("49").Gravado = oCONCEPTOS.Item("49").Total - oCONCEPTOS.Item("49").Exento

            Else
                Dim dblMontoAsignadoVacaciones As Double
                ' A trimmed worker type starting with "S" selects ValesDespensaSp, and any other
                ' type selects ValesDespensaCp.
                If Mid((oTRABAJADOR.TipoTrabajador.Trim), 1, 1) = "S" Then
                    dblMontoAsignadoVacaciones = gPARAMS02.ValesDespensaSp
                Else
                    dblMontoAsignadoVacaciones = gPARAMS02.ValesDespensaCp
                End If
                ''Operando dias de pago por monto asignado
                dblMontoAsignado = (oTRABAJADOR.SueldoDiario) * iDiasVig * dblMontoAsignadoVacaciones
                oCONCEPTOS.Item("45").Total = dblMontoAsignado
                Dim dblEXvales As Double = IIf(oCONCEPTOS.Item("45").Total <= dblVales, oCONCEPTOS.Item("45").Total, dblVales)
                oCONCEPTOS.Item("49").Total = oCONCEPTOS.Item("45").Total
                oCONCEPTOS.Item("EX49").Total = dblEXvales
                oCONCEPTOS.Item("49").Exento = dblEXvales
                oCONCEPTOS.Item("49").Gravado = oCONCEPTOS.Item("49").Total - oCONCEPTOS.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes a voucher complement (concept 45A), fully taxable and added to PGR1. A captured
    ''' Cap2 is paid as is. A captured Cap1 is prorated over days only for company key "003" and
    ''' then limited to thirty daily bases. Any other case leaves the Total at 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            mCONCEPTOS.Item("45A").Total = 0
                            Dim dblMontoAsignado As Double


                            mTRABAJADOR.LoadKardexBasico()

                            ' The month length comes from the period's FechaInicial and is used
                            ' only for categories other than "C".
                            Dim numDiasMes As Double = Date.DaysInMonth(Year(CDate(.FechaInicial)), Month(CDate(.FechaInicial))) 'Obtenemos el numero de días de ese mes, Aplica Categoria C...

                            Dim iDiasVig As Double
                            Dim iDiasVigAnt As Double
                            ' Days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. DVAC is filled by
                            ' p_20A, which ProcesarCalculoFiniquito runs earlier.
                            iDiasVig = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            iDiasVig -= mCONCEPTOS.Item("DAUS").Total
                            iDiasVig += mCONCEPTOS.Item("DIASO").Total
                            iDiasVigAnt = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            iDiasVigAnt -= mANUALES.Item("DAUS").AcumuladoMensual
                            iDiasVigAnt += mANUALES.Item("DIASO").AcumuladoMensual

                            Dim dblVales As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            ' The monthly limit is thirty daily bases rounded to a whole amount.
                            ' Example: base 103.74 gives 3,112.2, rounded to 3,112.
                            dblVales = Math.Round(dblVales, 0)


                            If mCONCEPTOS.Item("45A").Capturado Then
                                If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                                Else
                                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            ' Category "C" prorates over a fixed 30 days, and
                                            ' other categories over the real month length.
                                            ' Example: Cap1 3,000, a 28-day month and 14 days give
                                            ' 1,500. That is under a 3,000 limit, so it is paid in
                                            ' full.
                                            mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * (iDiasVig)

                                        Else

                                            mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / numDiasMes) * (iDiasVig)
                                        End If

                                    End If

                                    If mCONCEPTOS.Item("45A").Total > dblVales Then
                                        mCONCEPTOS.Item("45A").Total = dblVales
                                    End If
                                End If
                            End If
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                            mCONCEPTOS.Item("45A").Exento = 0
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the savings-box balance (concept 49Y). With captured input, the first nonzero of
    ''' Cap1 to Cap3 is the Total. Otherwise the Total is the balance under key "64". With no such
    ''' balance, the Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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
    ''' Sets concept 49Z only from captured input, taking the first nonzero of Cap1 to Cap3. If the
    ''' concept is not flagged, its Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace the tax step. Here it only forwards to
    ''' CalculaISRFiniquitoIncisoC with the AplicaPagoSubs flag that ProcesarCalculoFiniquito takes
    ''' from the settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try


            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 is the captured Cap1, or otherwise mirrors voucher concept 45. A negative 45
    ''' Total gives 0. It reads 45, so it has to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Returns the savings fund to the worker (concept 54B). With captured input, the first nonzero
    ''' of Cap1 to Cap3 is the amount. Otherwise the amount comes from the formula below, less
    ''' whatever 54B already accumulated in the year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dblIncluidoEnLiquidacion As Double = mANUALES.Item("54B").AcumuladoAnual  ''' Lo que se incluyo en el finiquito del trabajador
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
                    ' The formula runs only when a "54" balance exists. Without it, the Total is
                    ' left unchanged even if a "54A" balance is present.
                    If Not mSALDOS.Item("54") Is Nothing Then


                        ' Both balances, plus the period's 42 amount counted twice, less what 54B
                        ' already took this year. Example: 5,000 + 5,000 + 2 × 200 − 0 = 10,400.
                        ' A missing 54A balance counts as 0.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - dblIncluidoEnLiquidacion
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the union fee (concept 58), starting from 0. A captured Cap1 wins. Otherwise a fee
    ''' applies only when DVIG is nonzero, and then depends on category "S", the company key and
    ''' gPARAMS02.CuotaSindicalMonto.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dblCuotaSindical As Double
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    Dim dblTopeExento As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then
                        ''se toman solo las claves de compania que deben pagar cuota
                        If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") Or .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005" Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "003" Then
                                ' Company "003" pays 3% of pay for the payroll days. Example:
                                ' SueldoDiario 400 and DNOM 15 give 400 × 0.03 × 15 = 180.
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                ' Company "009" pays twice CuotaSindicalMonto less what concept
                                ' 58A accumulated this month. If both "003" and "009" conditions
                                ' fail, the fee stays 0.
                                mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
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
    ''' Tops concept 58A up to a monthly total of 69, but only for companies "009" and "012",
    ''' category "S" and at least one payroll day. Example: 40 already accumulated gives 29. At 69
    ''' or more, and when the concept is not flagged, the Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then  '' para que solo cobre al dia al sindicalizado
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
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
    ''' Same top-up rule as 58A for concept 58B, with a monthly total of 5. Example: 2 already
    ''' accumulated gives 3. A captured Cap1 replaces the top-up.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR

                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then  '' para que solo cobre al dia al sindicalizado
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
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
    ''' Sets concept 66 only when concept 56 has a nonzero Total, and otherwise zeroes it. Captured
    ''' input uses the first nonzero of Cap1 to Cap3. If none is set, the result is Cap1, which is
    ''' 0. Otherwise the bimonthly accumulation is topped up to gPARAMS02.PolizaSeguroInfonavit.
    ''' Example: policy 15 and 10 accumulated give 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
                                mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral)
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
#End Region

#Region "OTROS"
    ''' <summary>
    ''' Copies a captured Cap1 into concept 99's Total. If the concept is not flagged, its Total
    ''' keeps whatever value it had.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#Region "CONTROL DIAS TRABAJADOS NEGOCIO"

    ''' <summary>
    ''' Counts disability days (DINCAP) as absence rows of type 'I' in a date window. Parameter "A"
    ''' selects the cut dates and any other value the period dates. The start moves to
    ''' FechaUltimoMov when that date lies inside the window. Overridable, and a captured Cap1
    ''' replaces the count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dtFechaInicio As DateTime
            Dim dtFechaFin As DateTime
            Dim dtDtsConcUsuario As DataTable
            Dim whereAus As String
            Dim iDiasTotalesMes As Integer = 0

            If oCONCEPTOS.Item("DINCAP").Capturado Then
                oCONCEPTOS.Item("DINCAP").Total = oCONCEPTOS.Item("DINCAP").Cap1

            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    dtFechaInicio = oPERIODO.FechaCorteInicial
                    dtFechaFin = oPERIODO.FechaCorteFinal
                Else        '' Define el periodo real y no el horizonte
                    dtFechaInicio = oPERIODO.FechaInicial
                    dtFechaFin = oPERIODO.FechaFinal
                End If
                If CDate(oTRABAJADOR.FechaUltimoMov) >= CDate(dtFechaInicio) And CDate(oTRABAJADOR.FechaUltimoMov) <= CDate(dtFechaFin) Then
                    dtFechaInicio = oTRABAJADOR.FechaUltimoMov
                End If

                dtDtsConcUsuario = oTRABAJADOR.GetAusentismos()
                If dtDtsConcUsuario IsNot Nothing Then
                    ' The dates go into #MM/dd/yyyy# literals, as in p_30. When no absence table
                    ' is returned, the count stays 0.
                    whereAus = "(fecha_ausentismo>=#" & Format(CDate(dtFechaInicio), "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(CDate(dtFechaFin), "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    iDiasTotalesMes = dtDtsConcUsuario.Select(whereAus).Length
                End If
                oCONCEPTOS.Item("DINCAP").Total = iDiasTotalesMes
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absences (DIASF) only when gPARAMS02.PagoVigencia is "NO". With any other
    ''' value and no captured input, DIASF is left as it was. The count covers every row of the
    ''' global gdtFALTAS table whose cve146 equals the worker key.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim iTotalFaltas As Integer = 0
            Dim dtFechaInicio As DateTime
            Dim dtFechaFin As DateTime
            If oCONCEPTOS.Item("DIASF").Capturado Then
                oCONCEPTOS.Item("DIASF").Total = oCONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then ''solo toma las claves de persona que no pagan vigencia

                    Dim whereFalta As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtFechaInicio = oPERIODO.FechaCorteInicial
                        dtFechaFin = oPERIODO.FechaCorteFinal
                    Else        '' Define el periodo real y no el horizonte
                        dtFechaInicio = oPERIODO.FechaInicial
                        dtFechaFin = oPERIODO.FechaFinal
                    End If
                    If CDate(oTRABAJADOR.FechaUltimoMov) >= CDate(dtFechaInicio) And CDate(oTRABAJADOR.FechaUltimoMov) <= CDate(dtFechaFin) Then
                        dtFechaInicio = oTRABAJADOR.FechaUltimoMov
                    End If
                    whereFalta = "(cve146='" & Replace(oTRABAJADOR.Clave.Trim, "'", "''") & "')"
                    iTotalFaltas = gdtFALTAS.Select(whereFalta).Length

                    ' Payroll type "1" is capped at 6 absence days. Example: 8 rows give 6. Other
                    ' payroll types keep the full count.
                    If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotalFaltas > 6 Then '' No puede descontar mas de 6 dias de falta
                        iTotalFaltas = 6
                    End If

                    oCONCEPTOS.Item("DIASF").Cap1 = iTotalFaltas
                    oCONCEPTOS.Item("DIASF").Total = iTotalFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days (DVIG) as the worker's DiasTrabajados less vacation days (DVAC), so DVAC
    ''' has to be set first. A captured or nonzero Cap1 replaces the calculation. The result never
    ''' goes below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim operiodo As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS



            If oCONCEPTOS.Item("DVIG").Cap1 <> 0 Or oCONCEPTOS.Item("DVIG").Capturado Then
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DVIG").Cap1
            Else


                If gPARAMS02.PagoConfianza = True Then
                    ' With PagoConfianza on, in a month-end period and for a type other than "SA",
                    ' a period of at least 15 days and more than 15 days worked caps the days at
                    ' 15. Example: DiasTrabajados 16 and DVAC 3 give 12 instead of 13.
                    If Not oTRABAJADOR.TipoTrabajador.Trim = "SA" And operiodo.IsMesFin Then


                        If operiodo.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                            oCONCEPTOS.Item("DVIG").Total = 15 - oCONCEPTOS.Item("DVAC").Total
                        Else
                            oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                        End If


                    Else
                        oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                End If

            End If

            If oCONCEPTOS.Item("DVIG").Total < 0 Then
                oCONCEPTOS.Item("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim iDiasAusentismo As Integer
        Try

            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dsAusent As DataTable
            Dim whereAus As String

            Dim iMesAnt As Integer = CInt(oPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim iAñoAnt As Integer = CInt(oPERIODO.FechaCorteFinal.Year.ToString)
            If iMesAnt <= 0 Then
                iMesAnt = 12
                iAñoAnt -= 1
            End If

            Dim dtFechaAntInicio As DateTime = "23/" & iMesAnt & "/" & iAñoAnt
            Dim dtFechaAntFin As DateTime = "22/" & oPERIODO.FechaCorteFinal.Month.ToString & "/" & oPERIODO.FechaCorteFinal.Year.ToString


            ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates.
            ' It stores the count in DAUS and subtracts it from DVIG. A second call subtracts
            ' again, so it must run once and after DVIG is set. Example: DVIG 15 and 2 absences
            ' give 13.
            dsAusent = oTRABAJADOR.GetAusentismos()
            If dsAusent IsNot Nothing Then
                whereAus = "(fecha_ausentismo>=#" & Format(CDate(oPERIODO.FechaCorteInicial), "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(CDate(oPERIODO.FechaCorteFinal), "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                iDiasAusentismo = dsAusent.Select(whereAus).Length
            End If

            oCONCEPTOS.Item("DAUS").Total = 0
            oCONCEPTOS.Item("DAUS").Total = iDiasAusentismo
            With oCONCEPTOS.Item("DVIG")
                .Total -= oCONCEPTOS.Item("DAUS").Total
                If oCONCEPTOS.Item("DVIG").Total < 0 Then
                    oCONCEPTOS.Item("DVIG").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
#End Region

#Region "CONTROL NOMINA"
    ''' <summary>
    ''' Rounds net pay (PERC − DEDU) to a whole amount and books the difference in REDO. Adding REDO
    ''' to DEDU keeps PERC − DEDU equal to the rounded TOTA. Example: 1,234.56 rounds to 1,235, REDO
    ''' is −0.44 and DEDU falls by 0.44. Math.Round rounds halves to even, so 1,234.50 gives 1,234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Redondeo del neto a pagar; la diferencia se registra en REDO
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim dblParteEntera As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim dblDiferencia As Double

                dblDiferencia = .Item("TOTA").Total - dblParteEntera
                dblDiferencia = Math.Round(dblDiferencia, 2)

                .Item("REDO").Total = dblDiferencia
                .Item("TOTA").Total = dblParteEntera
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Delegates the indemnity exemption split to EXENTOS_INDEMNIZACION_G_.
    ''' ProcesarCalculoFiniquito calls it after concepts 32, 32A, 32B and 33 have their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


#Region "Procesa Calculo"
    ''' <summary>
    ''' Runs the whole settlement for one worker by calling every rule in a fixed order on the
    ''' shared collections. The later steps read totals written by the earlier ones, so calls should
    ''' not be reordered without checking those reads. Each called method catches its own errors, so
    ''' one failed rule leaves its concept unchanged and the run continues.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' The day counters run first because the perceptions below price their amounts from
            ' DIASF, DINCAP, DAUS, DVAC, DVIG and DNOM.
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

            ' The seventh-day counter runs only for "SEMANAL" periods whose TipoNomina is not "6".
            ' Otherwise SEPD keeps its prior value for p_45 and p_45A.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'sueldos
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
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must precede p_20B and p_21. It fills DVAC and flags concept 21, which decides
            ' the branch p_21 takes.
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
            ' The exemption split runs only after all four indemnity-type concepts have their
            ' Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C runs after p_40B, so the 40B amount it writes is not added to PGR1 a second
            ' time.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45 runs before p_45A and d_53, which read or mirror its results.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The perception total and the exempt and taxable totals are built only after every
            ' perception has been priced. c_PERC_PERCEPCIONES_ runs again near the end.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax step receives the AplicaPagoSubs flag stored on the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The credit deduction and, further down, the housing insurance run only when worked
            ' days are positive.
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
            ' Percepciones and deductions are totalled again after all deductions and provisions,
            ' before the electronic payroll step and the final concept.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ''INCISO 99.. PERO SE INDICO COLOCARLO AQUI POR LA ASIGNACION

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try
    End Sub
#End Region
End Class
