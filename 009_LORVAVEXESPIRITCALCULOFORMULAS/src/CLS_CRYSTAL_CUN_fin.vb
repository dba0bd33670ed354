' Computes an employee's termination payroll (finiquito) from the FechaIngreso, FechaBaja and
' amounts held in mFINIQUITO. Each method fills one or more entries of the shared mCONCEPTOS
' collection, keyed by concept code, by writing Total and, for taxable earnings, Exento and
' Gravado; none of them returns a value. Most methods honour a captured entry first (Capturado
' with Cap1, Cap2 or Cap3) and only otherwise derive the amount from the daily salary, mSALDOS
' balances, mANUALES accumulations and the gPARAMS02 parameters. Several earnings add their taxed
' part to PGR1 as they go, and ProcesarCalculoFiniquito runs everything in a fixed order because
' later concepts read totals left by earlier ones. Each concept method catches its own exceptions
' and only shows a message box, so a failure leaves that concept partly set while the run
' continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
''' <summary>
''' Derives from CLS_CRYSTAL_CUN. d_51_ISPT_ProyectaSUBSMen_FIN, c_DINCAP_DiasIncapacidadEGFIN and
''' c_DIASF_DiasFaltaInjustificada_FIN are Overridable, so a further subclass can replace them
''' without changing ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_CRYSTAL_CUN_fin
    Inherits CLS_CRYSTAL_CUN
    Dim OPERACION As String

#Region "Percepciones"
    ''' <summary>
    ''' Prices concepts 10, 17 and 18 from the daily salary and splits each into exempt and taxed
    ''' parts, and prices concept 11 at triple rate, fully taxed. The three exempt calculations
    ''' share one cap: 17 subtracts what 10 already used through EX10, and 18 subtracts both EX10
    ''' and EX17, so 10 must be worked out before the others. The taxed share of each goes into
    ''' PGR1. Nothing goes there when the salary is at or below the minimum-wage parameter.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'PAGA COMO CORRESPONDE
                'LOS EXENTOS SON HASTA UN 50% DE LAS PRIMERAS 9 HORAS, O 5 VECES EL SMG O UMA DIARIO, LO QUE RESULTE MAYOR

                .Item("10").Total = 0 : .Item("11").Total = 0 : .Item("EX10").Total = 0
                ' Cap multiplier for all three exempt calculations, read only from concept 10's
                ' Cap1. Fewer than 9 gives 1 and 9 or more gives 2, so 8 hours give 1 and 10 hours
                ' give 2, doubling the cap for 17 and 18 as well.
                Dim CAP1 As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then
                    ' Cap1 alone means hours paid at twice the hourly rate, which is the daily
                    ' salary divided by 8. For example, 6 hours at a 400 daily salary give 400 / 8
                    ' × 2 × 6 = 600. Cap2 alone is taken as the amount. When both or neither are
                    ' set, Total stays at the 0 assigned above.
                    If .Item("10").Cap1 <> 0.0 And .Item("10").Cap2 = 0.0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0.0 And .Item("10").Cap2 <> 0.0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    'calculo de exentos
                    Dim MONTO_EXENTO As Double = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CAP1
                    ' MONTO_EXENTO is five daily UMA or minimum-wage values, picked by Exento_UMA,
                    ' times CAP1; a base of 200 with CAP1 = 1 gives 1000. The salary test always
                    ' uses SalarioMinimoDf, even when the cap uses the UMA, and a worker at or
                    ' below it gets the whole amount exempt whatever the cap.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    ' Half is exempt while that half fits the cap. For example, 600 gives 300 ≤
                    ' 1000, so EX10 = 300 and the other 300 is added to PGR1.
                    ElseIf .Item("10").Total / 2 <= MONTO_EXENTO Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = MONTO_EXENTO
                        .Item("PGR1").Total += (.Item("10").Total - MONTO_EXENTO)
                        .Item("10").Exento = MONTO_EXENTO
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Cap1 hours at triple the hourly rate: 4 hours at 400 a day give 400 / 8 × 3
                    ' × 4 = 600. Overtime 11 never gets an exempt share, and the whole amount is
                    ' added to PGR1.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0.0 And .Item("17").Cap2 = 0.0 Then
                        ' Concept 17 prices Cap1 at twice the full daily salary, not the hourly
                        ' rate, so 2 at 400 give 1600.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0.0 And .Item("17").Cap2 <> 0.0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    'calculo de exentos
                    Dim MONTO_EXENTO As Double = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CAP1
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    ' The cap is shared with 10. With EX10 = 300 and a cap of 1000, a 17 Total of
                    ' 1600 gives 800 + 300 = 1100, which is over 1000, so the Else applies.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= MONTO_EXENTO Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the cap left after 10 is exempt: 1000 − 300 = 700 goes to EX17, and
                        ' 1600 − 700 = 900 goes to PGR1.
                        .Item("EX17").Total = MONTO_EXENTO - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = MONTO_EXENTO - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If


                End If


                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0.0 And .Item("18").Cap2 = 0.0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0.0 And .Item("18").Cap2 <> 0.0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ' The same cap as for 10 and 17, still scaled by concept 10's hours through
                    ' CAP1, not by 18's own Cap1.
                    Dim MONTO_EXENTO As Double = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CAP1
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    ' 18 may use only what 10 and 17 left, so the test adds EX10 and EX17 to half
                    ' of 18's Total before comparing with the cap.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= MONTO_EXENTO Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else
                        ' The remainder, cap − EX10 − EX17, is zero when 10 and 17 already used
                        ' the whole cap, and in that case all of 18 is taxed.
                        .Item("EX18").Total = MONTO_EXENTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = MONTO_EXENTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If

            End With
        Catch MsgE As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & MsgE.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays the Sunday premium as Sundays × daily salary × the PrimaDominical rate, taking the
    ''' count from Cap2 when it is nonzero and otherwise from Cap1. Up to one daily UMA or
    ''' minimum-wage value per Sunday is exempt, and the excess is taxed and added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Exits at once only when nothing was captured and both counts are zero. A
                    ' captured entry with both counts zero falls through both branches below and
                    ' changes nothing.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then Exit Function
                    Dim VALOR_UMA_SMG As Double

                    ' A Cap2 count bypasses the worker-type, department, position and rest-day
                    ' exclusions, which apply only on the Cap1 path.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        VALOR_UMA_SMG = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' For example, 2 Sundays at an 800 daily salary and a rate of 0.25 give
                        ' 400. With a base of 150 the cap is 300, so EX19 = 300 and 100 goes to
                        ' PGR1. At a 400 salary the Total of 200 is under the cap and fully
                        ' exempt.
                        If .Item("19").Total > VALOR_UMA_SMG * .Item("19").Cap2 Then
                            .Item("EX19").Total = VALOR_UMA_SMG * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - VALOR_UMA_SMG * .Item("19").Cap2)
                            .Item("19").Exento = VALOR_UMA_SMG * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ' Each exclusion uses InStr as a plain substring test on the parameter text. A
                    ' worker type, department or position code is excluded if it appears anywhere
                    ' in the list, even inside a longer code. An excluded worker gets Capturado =
                    ' False, and the function leaves without touching Total or the exempt fields.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        'PROCESOS PARA NO PAGAR PRIMA DOMINICAL A ALGUNOS PUESTOS
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False : Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False : Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False : Exit Function
                        End If
                        ' Workers whose first or second rest day, after trimming, is DOMINGO are
                        ' also skipped on this path.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False : Exit Function

                        End If
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        VALOR_UMA_SMG = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > VALOR_UMA_SMG * .Item("19").Cap1 Then
                            .Item("EX19").Total = VALOR_UMA_SMG * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - VALOR_UMA_SMG * .Item("19").Cap1)
                            .Item("19").Exento = VALOR_UMA_SMG * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento


                        End If

                    End If

                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vacation pay in 20A, either for the days accrued in the current service year or
    ''' from a table when the key is F09. It then copies the day count into DVAC and hands it to
    ''' concept 21. That way p_21_PRIMA_VACACIONAL_FIN_, which runs after this in
    ''' ProcesarCalculoFiniquito, can price the premium from the same days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    'PRIMERO TOMAMOS EN CUENTA LAS VACACIONES CAPTURADAS
                    If .Item("20A").Capturado = True Then
                        ' For a captured entry, Cap1 is taken as days at the daily salary and
                        ' otherwise Cap2 is taken as the amount. Either way the amount is fully
                        ' taxed and added to PGR1.
                        If .Item("20A").Cap1 <> 0.0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        'SI NO LIQUIDA A MAS DE UN AÑO
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Clearing 21 here means the copy at the end of this method runs
                            ' whenever 21.Cap3 is zero, replacing any earlier value in 21.Cap1.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim DIAS_VAC_DEV As Double = 0.0
                            Dim FECHA_INICIAL_CALCULAR As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                            ' When FechaBaja falls before the date returned by
                            ' fnUltimoAniversario, the start moves back one year. This keeps the
                            ' day count below positive when FechaBaja lies within the year before
                            ' that date.
                            If mFINIQUITO.FechaBaja < FECHA_INICIAL_CALCULAR Then
                                FECHA_INICIAL_CALCULAR = DateAdd(DateInterval.Year, -1, FECHA_INICIAL_CALCULAR) 'ULTIMO ANIVERSARIO - 1 AÑO
                            End If
                            ' The count is inclusive, so a start and end on the same day give 1
                            ' day.
                            Dim DIAS_TRABAJADOS As Integer = DateDiff(dateinterval.Day, FECHA_INICIAL_CALCULAR, mFINIQUITO.FechaBaja) + 1
                            Dim DIAS_VACACIONES_X_DIA As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            Dim DIAS_VACACIONES_PERIODO As Double = DIAS_VAC_DEV

                            ' Days accrue at PrestacionVacaciones / 365 per day worked. For
                            ' example, 12 days a year over 146 days give 4.8 days, which at a 400
                            ' daily salary is 1920. DIAS_VAC_DEV starts the sum at zero.
                            DIAS_VACACIONES_PERIODO += (DIAS_VACACIONES_X_DIA * DIAS_TRABAJADOS)
                            Dim importe_vac_periodo As Double = DIAS_VACACIONES_PERIODO * mTRABAJADOR.SueldoDiario

                            'OBTENMOS EL IMPORTE
                            Dim IMPORTE_DIAS_VACACIONES As Double = .Item("20A").Total
                            Dim IMPORTE_PRIMA_VACACIONAL As Double = (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            ' Cap1 keeps the fractional day count, which is later copied to DVAC
                            ' and to 21.Cap1.
                            .Item("20A").Cap1 = DIAS_VACACIONES_PERIODO

                            .Item("20A").Total = importe_vac_periodo
                            .Item("PGR1").Total += importe_vac_periodo
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                            'SI LIQUIDA MAS DE UN AÑO LA VACACIONES SE CALCULAN POR LA TABLA
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim A0_ As Integer

                            ' Years of service for the table lookup are the inclusive days from
                            ' hire to termination, cut to whole years.
                            A0_ = DateDiff(dateinterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            ' Integer division drops the fraction before the Truncate below
                            ' runs. So 400 days (1.096) give 1 year and 548 days (1.501)
                            ' give 1.
                            A0_ = A0_ \ 365
                            A0_ = Convert.ToInt32(Math.Truncate(A0_)) 'NOS DARIA LOS AÑOS A BUSCAR O BASE DE DIAS X PRESTACION

                            ' A stay under 365 days yields 0 and is raised to 1, so the lookup
                            ' always asks for at least the first year.
                            A0_ = IIf(A0_ <= 0, 1, A0_)

                            Dim P_VACViejas As Double = 0.0

                            ' FactoresDiferentes is called with the company, the fixed keys SAE
                            ' and SA, and the year count. Only the first row's VACACIONES_DIF is
                            ' read, as a number of days, and DBNull gives 0. A table with no rows
                            ' makes Rows(0) throw, and the Catch below leaves 20A as set so far.
                            Dim dtEsquemas As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", A0_)
                            If Not dtEsquemas Is Nothing Then
                                Dim drEsquema As DataRow = dtEsquemas.Rows(0)


                                P_VACViejas = IIf(Not IsDBNull(drEsquema.Item("VACACIONES_DIF")), drEsquema.Item("VACACIONES_DIF"), 0)
                            End If

                            .Item("20A").Cap1 = P_VACViejas

                            ' Unlike the non-F09 path, this amount is not added to PGR1 here.
                            .Item("20A").Total = P_VACViejas * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        End If

                    End If

                    ' DVAC carries the vacation days into later concepts.
                    ' p_45A_ComplementoVales_FIN_ adds it to its voucher day count.
                    .Item("DVAC").Total = .Item("20A").Cap1

                    ' Concept 21 receives the 20A days only if it has no Cap3 and was neither
                    ' captured nor given days already. Marking it Capturado sends
                    ' p_21_PRIMA_VACACIONAL_FIN_ to its captured path. After either non-captured
                    ' path above, that is therefore the path used whenever 21.Cap3 is zero.
                    If .Item("21").Cap3 = 0.0 And .Item("21").Capturado <> True Then

                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                            .Item("21").Cap1 = .Item("20A").Cap1
                            .Item("21").Capturado = True
                        End If

                    End If

                Catch MsgE As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & MsgE.Message)
                End Try
            End With
        End With

    End Function


    ''' <summary>
    ''' Pays the outstanding vacation balance as balance days × daily salary, all of it taxed. The
    ''' days, entitlement and duration are left in Cap1, Cap2 and Cap3. Unlike 20A, nothing is added
    ''' to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        With mCONCEPTOS
            Try
                Dim SALDO As Integer = 0
                Dim PRESTACION_V As Integer = 0
                Dim DURACION As Integer = 0

                If .Item("20B").Capturado = True Then
                    ' A captured Cap1 is taken as the balance. Cap2 and Cap3 are then written as 0
                    ' below, because PRESTACION_V and DURACION stay 0 on this path.
                    SALDO = .Item("20B").Cap1
                Else

                    ' Without a captured value, the balance is read only when PagaVac is exactly
                    ' SI. Otherwise, or when no row matches, the balance stays 0 and 20B comes out
                    ' as 0.
                    If mFINIQUITO.PagaVac = "SI" Then

                        ' Single quotes in the worker key are doubled so they cannot end the
                        ' filter string early. Only the first matching row of gdtVACACIONESSALDOS
                        ' is used.
                        Dim DRS_VACACIONES_SALDOS() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If DRS_VACACIONES_SALDOS.Length > 0 Then
                            SALDO = DRS_VACACIONES_SALDOS(0).Item("SALDO")
                            PRESTACION_V = DRS_VACACIONES_SALDOS(0).Item("PRESTACION")
                            DURACION = DRS_VACACIONES_SALDOS(0).Item("DURACION")
                            .Item("20B").Cap1 = SALDO
                            .Item("20B").Cap2 = PRESTACION_V
                            .Item("20B").Cap3 = DURACION
                        End If

                    End If

                End If

                ' These are written back on every path, so Cap1 to Cap3 always hold the values
                ' that produced Total.
                .Item("20B").Cap1 = SALDO
                .Item("20B").Cap2 = PRESTACION_V
                .Item("20B").Cap3 = DURACION

                .Item("20B").Total = SALDO * mTRABAJADOR.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            Catch MsgE As Exception
                MessageBox.Show("p_20B_LiqSaldoVacaciones : " & MsgE.Message)
            End Try
        End With

    End Function

#Region "Prima Vacacional FIN"
    'AQUI DEBE SER PRIMA VACACIONAL, VAC. PROPORCIONALES YA SE PAGARON EN EL CONCEPTO 20A 
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Picks between the captured and proportional premium routines. Once
                    ' p_20A_VacacionesProporcion has completed, the proportional path is taken
                    ' only when 20A was captured and 21 has a nonzero Cap1, no Cap3 and no
                    ' capture. Every other combination goes to the captured routine.
                    If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                        'SI SE CAPTURO, INDEPENDIENTEMENTE DE LIQ. MENOS DE UN AÑO
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        'CUANDO NO SE CAPTURO, SE DEBEN DE PAGAR ES PRIMA VACACIONAL PROPORCIONAL
                        'JUNTO CON LAS VAC. PROPORCIONALES
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & MsgE.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Computes the year-end bonus for the termination: a captured amount, a share of the current
    ''' calendar year, or a table value for F09. The result is then split against an exempt cap of
    ''' 30 daily UMA or minimum-wage values, less what was already exempted this year. The taxed
    ''' part is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("30").Capturado = True Then
                        ' Captured Cap1 and Cap2 are both read as amounts, not days, and the first
                        ' nonzero one wins.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    Else
                        'SI NO LIQUIDA MAS DE UN AÑO SE HACE EL AGUINALDO PROPORCIONAL
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            ' The year starts on January 1 of the FechaBaja year. The date
                            ' text reads the same under day-first and month-first cultures.
                            Dim FECHA_INICIAL_CALCULAR As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            ' A worker hired during the termination year counts from the hire date
                            ' instead of January 1.
                            If mFINIQUITO.FechaIngreso >= FECHA_INICIAL_CALCULAR Then
                                FECHA_INICIAL_CALCULAR = mFINIQUITO.FechaIngreso
                            End If

                            Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                            Dim DIAS_AUSENTES As Integer = 0
                            If Not dtAusentismos Is Nothing Then
                                ' Absences of types F, P, X and S between the start and FechaBaja,
                                ' inclusive, reduce the days. A worker with no absence table loses
                                ' none.
                                Dim strSelect As String = "(fecha_ausentismo>=#" & _
                                            Format(FECHA_INICIAL_CALCULAR, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                            Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                DIAS_AUSENTES = dtAusentismos.Select(strSelect).Length
                            End If
                            ' Inclusive days from the start to FechaBaja.
                            Dim DIAS_NOMINA As Integer = DateDiff(dateinterval.Day, FECHA_INICIAL_CALCULAR, mFINIQUITO.FechaBaja) + 1

                            DIAS_NOMINA = DIAS_NOMINA - DIAS_AUSENTES

                            Dim UNIDAD_PERIODO_AGNO As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                            Dim DIAS_PERIODO = DIAS_NOMINA
                            ' For example, 90 days with 2 absences leave 88. At 15 days a year
                            ' that gives 15 / 365 × 88 ≈ 3.62 days, or about 1446.58 at 400 a day.
                            ' Cap3 keeps the 88 days and Cap1 the 3.62.
                            Dim AGUIN_PROPORCIONAL As Double = UNIDAD_PERIODO_AGNO * DIAS_PERIODO * mTRABAJADOR.SueldoDiario

                            .Item("30").Cap3 = DIAS_PERIODO
                            .Item("30").Cap1 = UNIDAD_PERIODO_AGNO * DIAS_PERIODO
                            .Item("30").Total = AGUIN_PROPORCIONAL
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim A0_ As Integer

                            ' Uses the same year count as the vacation table lookup: whole years
                            ' of service, at least 1.
                            A0_ = DateDiff(dateinterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            ' Same as in the vacation path: integer division drops the
                            ' fraction, so 548 days give 1.
                            A0_ = A0_ \ 365
                            A0_ = Convert.ToInt32(Math.Truncate(A0_)) 'NOS DARIA LOS AÑOS A BUSCAR O BASE DE DIAS X PRESTACION

                            A0_ = IIf(A0_ <= 0, 1, A0_)

                            ' AGUIN_PROPORCIONAL is declared Integer, so the table's AGUINALDO_DIF
                            ' days are converted to a whole number before Cap1 and Total are set.
                            Dim AGUIN_PROPORCIONAL As Integer = 0

                            Dim dtEsquemas As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", A0_)
                            If Not dtEsquemas Is Nothing Then
                                Dim drEsquema As DataRow = dtEsquemas.Rows(0)


                                AGUIN_PROPORCIONAL = IIf(Not IsDBNull(drEsquema.Item("AGUINALDO_DIF")), drEsquema.Item("AGUINALDO_DIF"), 0)
                            End If

                            .Item("30").Cap1 = AGUIN_PROPORCIONAL
                            .Item("30").Total = AGUIN_PROPORCIONAL * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                    ' For example, a base of 100 gives 3000. With 1000 already exempt this year in
                    ' EX30, 2000 remains, and the result is never allowed below 0. A Total of
                    ' 1446.58 is then fully exempt, while 5000 gives 2000 exempt and 3000 taxed.
                    Dim AGUIN_EXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    AGUIN_EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                    AGUIN_EXENTO = IIf(AGUIN_EXENTO < 0, 0, AGUIN_EXENTO)

                    If .Item("30").Total > AGUIN_EXENTO And AGUIN_EXENTO > 0 Then
                        .Item("EX30").Total = AGUIN_EXENTO
                        .Item("30").Exento = AGUIN_EXENTO
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= AGUIN_EXENTO And AGUIN_EXENTO > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf AGUIN_EXENTO = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    End If


                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & MsgE.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 32, with Cap1 holding the day count and Total the amount. Exento and Gravado
    ''' are not set here. ProcesarCalculoFiniquito runs c_EXENTOS_INDEMNIZACION_ after all the
    ''' indemnity and seniority concepts.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' Captured, for any key except F05: Cap1 is days at the daily salary, otherwise
                ' Cap2 or then Cap3 is the amount, and all zero gives 0.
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
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Not captured: the first nonzero mFINIQUITO field wins, in this order. A
                    ' fixed amount is turned back into days, so 12000 at 400 a day is 30 days.
                    ' Months count as 30 days each, so 3 months at 400 give 90 days and 36000. If
                    ' all four fields are zero, Cap1 and Total keep their entry values.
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
                    ' For F05, captured or not, the same order applies but Cap3 serves as the
                    ' daily rate instead of the daily salary. Cap3 therefore has to hold that rate
                    ' before this runs.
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

            End With
        Catch MsgE As Exception
            MessageBox.Show("p_32_Indemnizacion : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out years of service into CAP_ANIOS for concept 32A. Total is recomputed from them
    ''' only for key F03 or when mTRABAJADOR.Antiguedad is 15 or more. Otherwise Total stays as
    ''' captured or as it was on entry, and the whole Total is taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim VALOR_UMA_SMF As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim CAP_ANIOS As Double

            If mCONCEPTOS.Item("32A").Capturado = True Then
                ' Captured: Cap1 supplies the years and Cap2 the amount. The amount is still
                ' replaced below when the years are positive and the F03 or seniority condition
                ' holds.
                CAP_ANIOS = (mCONCEPTOS.Item("32A").Cap1)
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                CAP_ANIOS = mFINIQUITO.AntiguedadDias

                CAP_ANIOS /= 365

                ' A fraction of 0.49 or more rounds up to the next whole year, while smaller
                ' fractions are kept rather than dropped. So 1280 days → 3.507 → 4 years, but 1100
                ' days → 3.014 years.
                If CAP_ANIOS - Convert.ToDouble(Decimal.Truncate(CAP_ANIOS)) >= 0.49 Then
                    CAP_ANIOS = CDbl(Decimal.Add(Decimal.Truncate(CAP_ANIOS), 1))
                Else
                    CAP_ANIOS = mFINIQUITO.AntiguedadDias / 365
                End If
            End If




            If CAP_ANIOS > 0.0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' Cap1 = years × seniority in days. For example, 4 years with Antiguedad 3.5
                    ' gives 4 × 1277.5 = 5110, and Total = daily salary × 5110.
                    mCONCEPTOS.Item("32A").Cap1 = CAP_ANIOS * (mTRABAJADOR.Antiguedad * 365)

                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
                ' This test is independent of the F03 test. When both hold, the same values are
                ' simply written twice.
                If mTRABAJADOR.Antiguedad >= 15.0 Then

                    mCONCEPTOS.Item("32A").Cap1 = CAP_ANIOS * (mTRABAJADOR.Antiguedad * 365)

                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch MsgE As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 32B sets Total, from Cap1. Otherwise Total is left as found, and no exempt
    ''' or taxed split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
        Catch MsgE As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium as days × a daily rate capped at twice the UMA or
    ''' minimum-wage value, chosen by AplicaUma = SI. A captured Cap1 is days and Cap2 an amount.
    ''' Without capture it is computed only for key F03 or when mTRABAJADOR.Antiguedad is 15 or
    ''' more, and the years then come from mFINIQUITO.Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim VALOR_UMA_SMG As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The rate is capped: with a base of 100, a worker on 400 a day is paid 200
                    ' per day, while one on 180 keeps 180.
                    If mTRABAJADOR.SueldoDiario > VALOR_UMA_SMG * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (VALOR_UMA_SMG * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim CAP_ANIOS As Double

                    CAP_ANIOS = mFINIQUITO.Antiguedad

                    ' This rounding differs from 32A. Fractions of 0.49 or more go up and smaller
                    ' ones are dropped, so 5.6 → 6 and 5.3 → 5.
                    If CAP_ANIOS - Convert.ToDouble(Decimal.Truncate(CAP_ANIOS)) >= 0.49 Then
                        CAP_ANIOS = CDbl(Decimal.Add(Decimal.Truncate(CAP_ANIOS), 1))
                    Else
                        CAP_ANIOS = Convert.ToDouble(Decimal.Truncate(CAP_ANIOS))
                    End If

                    If mTRABAJADOR.SueldoDiario > VALOR_UMA_SMG * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' For example, a rate of 200, PrimaAntiguedad of 12 days a year and 6
                        ' years give 200 × 12 × 6 = 14400. Cap1 keeps the 12, not the total days.
                        mCONCEPTOS.Item("33").Total = (VALOR_UMA_SMG * 2) * mFINIQUITO.PrimaAntiguedad * CAP_ANIOS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * CAP_ANIOS
                    End If

                End If
                ' This runs after the F03 block, not instead of it. Both blocks give identical
                ' results, so the second write changes nothing when both conditions hold.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Dim CAP_ANIOS As Double
                    CAP_ANIOS = mFINIQUITO.Antiguedad

                    If CAP_ANIOS - Convert.ToDouble(Decimal.Truncate(CAP_ANIOS)) >= 0.49 Then
                        CAP_ANIOS = CDbl(Decimal.Add(Decimal.Truncate(CAP_ANIOS), 1))
                    Else
                        CAP_ANIOS = Convert.ToDouble(Decimal.Truncate(CAP_ANIOS))
                    End If

                    If mTRABAJADOR.SueldoDiario > VALOR_UMA_SMG * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (VALOR_UMA_SMG * 2) * mFINIQUITO.PrimaAntiguedad * CAP_ANIOS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * CAP_ANIOS
                    End If
                End If
            End If

        Catch MsgE As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & MsgE.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the Total already in place is used. Either way the
    ''' whole amount is added to PGR1, which accumulates rather than being assigned, so each call
    ''' adds it again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch MsgE As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & MsgE.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' The 41A amount is copied into 53E only when 41A is captured.
                    .Item("53E").Total = .Item("41A").Total
                End If
                ' Added to PGR1 whether or not 41A was captured, using the Total already in place.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch MsgE As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is priced as days × daily salary, and the same amount is written into 40B,
    ''' fully taxed. In ProcesarCalculoFiniquito this runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so
    ''' the 40B copy does not pass through that method's PGR1 addition. Only the 41C line below adds
    ''' it.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = (.Item("41C").Cap1) * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & MsgE.Message)
        End Try
    End Function


#End Region


    ''' <summary>
    ''' Pays concept 44, either as captured or as the 54 balance plus the current 42 amount, and
    ''' always fully exempt. EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds
    ''' to it. The combined exempt figure is therefore right only when this method runs first.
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento keep their entry values, and only the
                    ' 42 amount is added to them.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch MsgE As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of concept 44 that uses balance 54A and the same 42 amount. It adds its exempt
    ''' amount onto EX44 instead of replacing it.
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
        Catch MsgE As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices voucher concept 45 and records its exempt and taxed split on concept 49. The days are
    ''' DNOM, or DVIG when DNOM is zero, plus SEPD and DPEND. The exempt cap is one daily UMA or
    ''' minimum-wage value per such day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mTRABAJADOR_MES_ANTERIOR As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Dim mTRABAJADOR_MES_ACTUAL As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)


            Dim DIAS_VALES As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When both DVIG and DNOM are nonzero, DNOM wins. When both are zero,
                    ' DIAS_VALES starts at 0 and only SEPD and DPEND count.
                    If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                        DIAS_VALES = .Item("DVIG").Total
                    ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                        DIAS_VALES = .Item("DNOM").Total
                    ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                        DIAS_VALES = .Item("DNOM").Total
                    End If
                    DIAS_VALES = DIAS_VALES + .Item("SEPD").Total + .Item("DPEND").Total

                    'VALOR DE LOS VALES EXENTOS INDIVIDUAL POR 30 DIAS
                    Dim VALOR_VALES_SMG As Double = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                    'POR CADA DIA
                    VALOR_VALES_SMG = VALOR_VALES_SMG / 30
                    'POR LOS DIAS TRABAJADOS DEL MISMO
                    VALOR_VALES_SMG = VALOR_VALES_SMG * DIAS_VALES

                    'INICIALIZAMOS EN CERO EL CONCEPTO
                    Dim IMPORTE_VALES As Double = 0.0
                    ' At this point VALOR_VALES_SMG is one base value per voucher day, since × 30
                    ' and ÷ 30 cancel; a base of 100 over 15 days gives 1500. Total starts at 0,
                    ' so a non-captured run never keeps an old amount.
                    .Item("45").Total = IMPORTE_VALES
                    'SI ESTA CAPTURADOS LOS VALES
                    If .Item("45").Capturado = True Then
                        'TOMAMOS EL IMPORTE DEL CONCEPTO
                        IMPORTE_VALES = .Item("45").Cap1
                        ' A captured Cap1 is taken as the amount and is exempt in full, without
                        ' any check against the cap.
                        .Item("45").Total = IMPORTE_VALES

                        .Item("49").Total = .Item("45").Total
                        .Item("EX49").Total = IMPORTE_VALES
                        .Item("49").Exento = IMPORTE_VALES
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    Else
                        Dim VALOR_VALES_PAR As Double
                        ' The rate parameter is chosen by the first letter of TipoTrabajador: S
                        ' uses ValesDespensaSp, and anything else uses ValesDespensaCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            VALOR_VALES_PAR = gPARAMS02.ValesDespensaSp
                        Else
                            VALOR_VALES_PAR = gPARAMS02.ValesDespensaCp
                        End If
                        ' For example, a 400 daily salary over 15 days at a rate of 0.1 gives 600.
                        ' That is under a 1500 cap, so all of it is exempt. Any amount above the
                        ' cap is exempt only up to the cap.
                        IMPORTE_VALES = mTRABAJADOR.SueldoDiario * DIAS_VALES * VALOR_VALES_PAR
                        .Item("45").Total = IMPORTE_VALES
                        'EL IMPORTE EXENTO NO PUEDE SER MAYOR QUE EL TOPE EXENTO
                        Dim IMPORTE_VALES_EXENTOS As Double = IIf(.Item("45").Total <= VALOR_VALES_SMG, .Item("45").Total, VALOR_VALES_SMG)

                        ' Concept 45 itself gets no split. The amount and its exempt and taxed
                        ' parts go to 49 and EX49, and nothing is added to PGR1.
                        .Item("49").Total = .Item("45").Total
                        .Item("EX49").Total = IMPORTE_VALES_EXENTOS
                        .Item("49").Exento = IMPORTE_VALES_EXENTOS
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End If

                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices complement 45A from a captured monthly amount, prorated by the days in the period and
    ''' capped at 30 base values, then fully taxed and added to PGR1. Only a captured entry produces
    ''' an amount. Otherwise Total stays at the 0 set first, and 0 is added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim DIAS_MES As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Voucher days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. DVAC comes from
                ' p_20A_VacacionesProporcion, which runs earlier in ProcesarCalculoFiniquito.
                Dim DIAS_VALES As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DIAS_VALES -= .Item("DAUS").Total 'Antes de que tomara lo acumulado mes, ahora lo acumulado mes - mensual
                DIAS_VALES += .Item("DIASO").Total

                Dim DIAS_VALES_ACUM As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DIAS_VALES_ACUM -= mANUALES.Item("DAUS").AcumuladoMensual 'Antes de que tomara lo acumulado mes, ahora lo acumulado mes - mensual
                DIAS_VALES_ACUM += mANUALES.Item("DIASO").AcumuladoMensual

                'VALOR DE LOS VALES EXENTOS INDIVIDUAL POR 30 DIAS
                Dim VALOR_VALES_SMG As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' The cap is rounded to whole units, so a base of 100.4 gives 3012.
                VALOR_VALES_SMG = Math.Round(VALOR_VALES_SMG, 0)

                If .Item("45A").Capturado = True Then
                    ' A captured Cap2 is used as the amount as it stands, without the cap.
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is a monthly amount. Category C divides it by 30, while others
                        ' divide it by the calendar days of the month containing FechaInicial. For
                        ' example, 900 over 20 voucher days gives 600 for C and about 580.65 in a
                        ' 31-day month.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DIAS_VALES
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DIAS_MES) * DIAS_VALES
                        End If
                        ' Only the prorated Cap1 result is held to the cap.
                        If .Item("45A").Total > VALOR_VALES_SMG Then
                            .Item("45A").Total = VALOR_VALES_SMG
                        End If

                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch MsgE As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & MsgE.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured: the first nonzero of Cap1, Cap2 and Cap3, else 0. Otherwise the 64 balance is used
    ''' when present, and with no balance Total is left as found. No exempt or taxed split is set.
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
                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If

            End With
        Catch MsgE As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry sets Total, to the first nonzero Cap or 0. Otherwise Total is
    ''' untouched.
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
        Catch MsgE As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & MsgE.Message)
        End Try
    End Function

#Region "Deducciones FIN"
    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the
    ''' same collections and the AplicaPagoSubs flag taken from mFINIQUITO.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch MsgE As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured Cap1; otherwise it mirrors the 45 Total, with negative values turned into 0.
    ''' It reads 45 as left by p_45_ValesDespensa_FIN, which runs earlier in the run.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    'CONSIDERAMOS SUS VALES AL 100%
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else


                        .Item("53").Total = .Item("45").Total

                    End If


                End If
            End With
        Catch msgEx As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & msgEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry takes the first nonzero Cap, else 0. Otherwise, when a 54 balance exists,
    ''' Total is balance 54 plus balance 54A plus twice the 42 amount, less the year's accumulated
    ''' 54B; for example, 5000 + 5000 + 2 × 250 − 1000 = 9500. With no 54 balance, Total is left as
    ''' found.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim ACUMULADO_EX543 As Double = mANUALES.Item("54B").AcumuladoAnual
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
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - ACUMULADO_EX543
                End If
            End With
        Catch MsgE As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & MsgE.Message)
        End Try
    End Function



    ''' <summary>
    ''' Concept 58 starts at 0 on every call. A captured Cap1 wins, and otherwise an amount is set
    ''' only when DVIG is nonzero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim SEGURO_VIDA As Boolean = True
                Dim VALOR_UMA_SMG As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                    'cuando no es capturado el concepto
                ElseIf .Item("DVIG").Total <> 0 Then
                    With mTRABAJADOR

                        ' And binds tighter than Or, so this is true in either of two cases. The
                        ' first is category S with a nonzero CuotaSindicalMonto at a company
                        ' outside the listed codes. The second is company 005 at any branch other
                        ' than 005, regardless of category or amount. Either way the flat
                        ' CuotaSindicalMonto applies.
                        If ((.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0)) And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' Remaining category S workers: company 003 pays 3 percent of the daily
                        ' salary per DNOM day (400 × 0.03 × 15 = 180). Company 009 with DNOM > 0
                        ' pays twice CuotaSindicalMonto less the month's accumulated 58A. Any
                        ' other company leaves 0.
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "003" Then
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total
                            End If

                            If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                            End If

                        End If

                    End With
                End If


            Catch MsgE As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & MsgE.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012, category S, with at least one DNOM day. A captured
    ''' Cap1 wins; otherwise the month's accumulated 58A is topped up to 69, so 40 already taken
    ''' gives 29. At 69 or more, or outside these conditions, Total is left as found.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58A").Capturado = True Then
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
        Catch MsgE As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as d_58A_SEGURO_VIDA_CROC_FIN_, for concept 58B and a monthly ceiling
    ''' of 5; 3 already taken gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                            If mCONCEPTOS.Item("58B").Capturado = True Then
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
        Catch MsgE As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & MsgE.Message)
        End Try
    End Function
    ''' <summary>
    ''' Set only for workers with a nonzero 56 Total in this run. ProcesarCalculoFiniquito also
    ''' calls it only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached when all three Caps are zero, so Total becomes 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Tops the bimonthly accumulation up to PolizaSeguroInfonavit. With 300
                        ' already charged and a parameter of 500, 200 is charged now; at or above
                        ' the parameter nothing is charged.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If

                    End If

                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch MsgE As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & MsgE.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 99 sets Total, from Cap1. Otherwise Total is left as found.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch MsgE As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & MsgE.Message)
        End Try
    End Function

#End Region

#Region "Neto"
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim FECHA_INICIO As Date : Dim FECHA_FIN As Date
                    Dim DIAS_INCAPACIDAD As Integer = 0

                    If .Item("DINCAP").Capturado = True Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FECHA_INICIO = mPERIODO.FechaCorteInicial
                            FECHA_FIN = mPERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIO = mPERIODO.FechaInicial
                            FECHA_FIN = mPERIODO.FechaFinal
                        End If

                        ' A FechaUltimoMov inside the window moves its start to that date, so days
                        ' before it are not counted.
                        If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIO And mTRABAJADOR.FechaUltimoMov <= FECHA_FIN Then FECHA_INICIO = mTRABAJADOR.FechaUltimoMov


                        Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        If Not dtAusentismos Is Nothing Then
                            Dim strSelect As String = "(fecha_ausentismo>=#" & _
                                        Format(FECHA_INICIO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                        Format(FECHA_FIN, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                            DIAS_INCAPACIDAD = dtAusentismos.Select(strSelect).Length
                        End If
                        .Item("DINCAP").Total = DIAS_INCAPACIDAD

                    End If

                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIASF is either captured or, only when PagoVigencia is NO, counted from gdtFALTAS. When
    ''' neither applies, DIASF keeps its entry values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DIAS_FALTAS As Integer = 0

                    If .Item("DIASF").Capturado = True Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1

                    ElseIf gPARAMS02.PagoVigencia = "NO" Then

                        Dim FECHA_INICIO As Date : Dim FECHA_FIN As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIO = mPERIODO.FechaCorteInicial
                            FECHA_FIN = mPERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIO = mPERIODO.FechaInicial
                            FECHA_FIN = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIO And mTRABAJADOR.FechaUltimoMov <= FECHA_FIN Then FECHA_INICIO = mTRABAJADOR.FechaUltimoMov

                        ' The filter matches only on the worker key in cve146, with quotes
                        ' doubled, so every gdtFALTAS row for this worker counts once.
                        Dim strSelect As String = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')"

                        DIAS_FALTAS = gdtFALTAS.Select(strSelect).Length

                        'Limitar los dias de falta que pueden reportarse en quincenal a seis por periodo
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIAS_FALTAS > 6 Then DIAS_FALTAS = 6

                        .Item("DIASF").Cap1 = DIAS_FALTAS
                        .Item("DIASF").Total = DIAS_FALTAS
                    End If

                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & MsgE.Message)
        End Try
    End Function


    ''' <summary>
    ''' DVIG is set from a nonzero or captured Cap1. Otherwise it is days worked minus the vacation
    ''' days in DVAC, floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else

                        If gPARAMS02.PagoConfianza = True Then
                            ' When PagoConfianza is on, in a month-end period for types other than
                            ' SA, a period of 15 or more days with more than 15 days worked is
                            ' held to 15. For example, 16 days worked with 3 vacation days give
                            ' 12.
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin = True Then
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
        Catch MsgE As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE from FechaCorteInicial to FechaCorteFinal
    ''' into DAUS and subtracts them from DVIG, floored at 0. DVIG has to be set before this runs,
    ''' and a second call would subtract the same days again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim MESS As Integer = CInt(.FechaCorteFinal.Month.ToString()) - 1
                        Dim YEARR As Integer = CInt(.FechaCorteFinal.Year.ToString())
                        ' Takes the month before the cut-off month; a January cut-off wraps to
                        ' month 12 of the previous year.
                        If MESS <= 0 Then
                            MESS = 12
                            YEARR = YEARR - 1
                        End If
                        Dim FECHA_INICIO As Date = CDate("23/" & MESS & "/" & YEARR)
                        Dim FECHA_FIN As Date = CDate("22/" & .FechaCorteFinal.Month.ToString() & "/" & .FechaCorteFinal.Year.ToString())

                        Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        Dim DIAS_AUSENTISMOS As Integer = 0
                        If Not dtAusentismos Is Nothing Then
                            Dim strSelect As String = "(fecha_ausentismo>=#" & _
                                                Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                                Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            DIAS_AUSENTISMOS = dtAusentismos.Select(strSelect).Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = DIAS_AUSENTISMOS
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0

                    End With
                End With
            End With
        Catch MsgE As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nets PERC − DEDU into TOTA, rounds it to whole units and books the cents in REDO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round on a Double rounds midpoints to even, so 10234.60 → 10235, 10234.30 →
                ' 10234 and 10234.50 → 10234.
                Dim tmp_NETO As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim tmp_Centavos As Double = .Item("TOTA").Total - tmp_NETO
                tmp_Centavos = Math.Round(tmp_Centavos, 2)
                ' REDO holds the net minus the rounded net (−0.40 or 0.30 in those examples).
                ' Adding it to DEDU makes PERC − DEDU equal the rounded TOTA.
                .Item("REDO").Total = tmp_Centavos
                .Item("TOTA").Total = tmp_NETO
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch MsgE As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & MsgE.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exemption split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ with the same collections.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch MsgE As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & MsgE.Message)
        End Try
    End Function


#End Region


    ''' <summary>
    ''' Runs the whole termination payroll for one worker on the shared collections, in a fixed
    ''' order. Day counts come first, then earnings, gross sums, balances and deductions, tax and
    ''' other deductions, provisions and the final sums. Later steps read totals left by earlier
    ''' ones, so moving a call can change results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Incidence and day counts are filled before any earning is priced.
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

            'PRIMA DE DISPONIBILIDAD
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_10 writes EX10 before pricing 17 and 18 within the same call. All earnings that
            ' add to PGR1 run before c_PGR1_PERCEPCION_GRAVADA_ further down.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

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

            ' p_20A has to precede p_21, because it fills 21.Cap1 and Capturado, and p_45A,
            ' because it fills DVAC.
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

            ' Concepts 32, 32A, 32B and 33 are all set before c_EXENTOS_INDEMNIZACION_ works out
            ' their exemption.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_40B runs before p_41C, so the 40B value written by p_41C is not added to PGR1
            ' twice.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_45 fills concept 45 here, and d_53_VALES_DESPENSA_FIN mirrors it later at the
            ' deductions stage.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'EN ESTE SE RECUPERAN DEVUELTOS DE INFONAVIT

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The gross, exempt and taxed sums are taken only after every earning,
            ' fnAplicaPercepciones and p_890Z have run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'APLICA TODOS LOS SALDOS(QUE NO SON PRESTAMOS) POR UN SOLO TRABAJADOR
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax step runs after the gross sums and after fnAplicaSaldoSyDeducciones.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)


            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 56 and 66 apply only to workers with DVIG days left.
            ' d_66_SEGURO_VIVIENDA_FIN_ also requires a nonzero 56 Total.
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

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Ajuste de pagos ausentimos y faltas del mes anterior pagado/malpagado


            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are summed again here because further deductions were set after the
            ' first PERC pass.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch MsgE As Exception
            ' Shown and passed on to CLS_FINIQUITO, which then saves nothing of the run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & MsgE.Message)
            ' Throw rethrows the same exception with its stack, unlike the concept methods here,
            ' which only show the message.
            Throw
        End Try
    End Sub

End Class
