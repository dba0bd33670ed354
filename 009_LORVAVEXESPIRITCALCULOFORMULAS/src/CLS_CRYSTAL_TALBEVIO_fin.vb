' Computes the settlement amounts of payroll concepts for one worker: overtime, concept 19,
' proportional and outstanding vacation, concept 30, indemnities, seniority, bonuses, savings and
' voucher items, several deductions, day counters and the rounded net. Every routine works on the
' same CLS_COLLECTION_CONCEPTOS, keyed by concept code, writing Total, Exento and Gravado and
' often adding a taxable share into the running PGR1 item. A concept flagged Capturado, or holding
' entered Cap1 to Cap3 values, usually takes those figures instead of the calculated ones.
' ProcesarCalculoFiniquito runs all steps in a fixed order, because many read items that earlier
' steps fill.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ARITMETICA
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DATASQL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Extends CLS_CRYSTAL_TALBEVIO with settlement routines named after the concept code they fill and
''' grouped by the prefixes p_, d_ and c_. Each routine defined here traps its own exception and
''' shows it in a message box with its name, so a failure can leave a concept partly written while
''' ProcesarCalculoFiniquito carries on with the next step. None of the functions sets a return
''' value; all results travel through the concept items.
''' </summary>
Public Class CLS_CRYSTAL_TALBEVIO_fin
    Inherits CLS_CRYSTAL_TALBEVIO

    Dim OPERACION As String

    ''' <summary>
    ''' Fills overtime concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exemption cap,
    ''' used up in that order: 17 may only take what EX10 left, and 18 only what EX10 and EX17 left.
    ''' Exempt parts go to the EXnn items and to each concept's Exento, taxable parts are added to
    ''' PGR1, so calling this twice in one calculation counts PGR1 twice.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' Only 10, 11 and EX10 are reset here; EX10 has to start at 0 because the 17 and
                ' 18 blocks subtract it from the shared cap.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The cap multiplier for all three blocks comes from concept 10's Cap1 alone:
                ' under 9 gives 1, 9 or more gives 2. Example: Cap1 6 gives factor 1, Cap1 12
                ' gives factor 2, even when concept 17 or 18 is the one being capped.
                Dim factor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim mSimple_DobleUMA As Double

                If .Item("10").Capturado Then

                    ' Cap1 is a count priced at one eighth of SueldoDiario, doubled; Cap2 is a
                    ' fixed amount. Example: SueldoDiario 400 and Cap1 6 give 400 / 8 * 2 * 6 =
                    ' 600. Exactly one of the two is expected to be nonzero; with both set neither
                    ' line fires and Total keeps the 0 set above.
                    If Not .Item("10").Cap1 = 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1 'tiempo extra X2
                    If .Item("10").Cap1 = 0 And Not .Item("10").Cap2 = 0 Then .Item("10").Total = .Item("10").Cap2 'prima extra

                    ' The cap is 5 daily units times factor; the unit is UMA_Diario when
                    ' Exento_UMA is set, otherwise SalarioMinimoDf. Example: a unit of 100 with
                    ' factor 1 gives 500, with factor 2 gives 1000.
                    mSimple_DobleUMA = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor

                    ' A worker earning SalarioMinimoDf or less gets the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above that wage half of the amount is exempt, up to the cap, and the
                        ' rest is taxable. Example with Total 600: a cap of 500 gives 300 exempt
                        ' and 300 added to PGR1; a cap of 250 takes the else branch, giving 250
                        ' exempt and 350 added to PGR1.
                        If .Item("10").Total / 2 <= mSimple_DobleUMA Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mSimple_DobleUMA
                            .Item("PGR1").Total += .Item("10").Total - mSimple_DobleUMA
                            .Item("10").Exento = mSimple_DobleUMA
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If 'tiempo extra inciso 10

                ' Concept 11 is calculated only when captured.
                If .Item("11").Capturado Then
                    ' Concept 11 is priced at three times one eighth of SueldoDiario and is never
                    ' exempt, so its whole Total goes to PGR1. Example: 400 / 8 * 3 * 4 = 600.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    ' Unlike concept 10, Cap1 here multiplies the full SueldoDiario doubled, with
                    ' no division by 8. Example: 400 * 2 * 1 = 800.
                    If Not .Item("17").Cap1 = 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1 'tiempo extra X2
                    If .Item("17").Cap1 = 0 And Not .Item("17").Cap2 = 0 Then .Item("17").Total = .Item("17").Cap2 'prima extra

                    ' Same cap shape as for concept 10, but the unit follows concept 17's own
                    ' Exento_UMA flag while the factor still comes from concept 10's Cap1.
                    mSimple_DobleUMA = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 is tested together with EX10, so concept 10's exemption has
                        ' first claim on the cap. Example: cap 1000, EX10 300 and Total 1600: 800
                        ' + 300 exceeds 1000, so EX17 becomes 700 and the remaining 900 goes to
                        ' PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mSimple_DobleUMA Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mSimple_DobleUMA - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mSimple_DobleUMA - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If 'tiempo extra inciso 17

                If .Item("18").Capturado Then
                    ' Concept 18 is priced the same way as 17: SueldoDiario doubled per unit of
                    ' Cap1, or Cap2 as a fixed amount.
                    If Not .Item("18").Cap1 = 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1 'tiempo extra X2
                    If .Item("18").Cap1 = 0 And Not .Item("18").Cap2 = 0 Then .Item("18").Total = .Item("18").Cap2 'prima extra

                    mSimple_DobleUMA = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 may only use what EX10 and EX17 left of the cap. Example: cap
                        ' 1000, EX10 300, EX17 700 and Total 400: 200 + 1000 exceeds 1000, so EX18
                        ' becomes 0 and all 400 goes to PGR1.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mSimple_DobleUMA Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mSimple_DobleUMA - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mSimple_DobleUMA - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If 'tiempo extra inciso 18
            End With

        Catch ex As Exception
            ' The message carries only the exception text; items written before the failure keep
            ' their new values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 19 from a day count, where Cap2 takes precedence over Cap1. The Cap2 path
    ''' prices the days directly, while the Cap1 path first applies the exclusion checks by worker
    ''' type, department, position and rest day. One daily unit per counted day is exempt, and only
    ''' the excess is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when either count is nonzero or the captured flag is set; with both
                    ' counts at 0 and only the flag set, neither branch below matches and nothing
                    ' is written.
                    If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                        Dim Simple_DobleUMA As Double
                        If Not .Item("19").Cap2 = 0 Then
                            ' Total is days * SueldoDiario * PrimaDominical. Example: Cap2 2, wage
                            ' 400 and PrimaDominical 0.25 give 200; with a unit of 150 the exempt
                            ' limit is 2 * 150 = 300, so all 200 is exempt and PGR1 is untouched.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Simple_DobleUMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Only the part above unit * days is taxable. Example: Total 500
                            ' against a limit of 300 gives EX19 300, Exento 300, Gravado 200, and
                            ' adds 200 to PGR1.
                            If .Item("19").Total > Simple_DobleUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = Simple_DobleUMA * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (Simple_DobleUMA * .Item("19").Cap2)
                                .Item("19").Exento = (Simple_DobleUMA * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf Not .Item("19").Cap1 = 0 Then
                            ' InStr returns the position of the worker's code inside the parameter
                            ' list, so any nonzero position excludes the worker, a partial match
                            ' inside a longer code included; Capturado is cleared and the routine
                            ' returns before any amount is written.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then .Item("19").Capturado = False : Exit Function
                            ' A worker whose first or second rest day is DOMINGO is excluded the
                            ' same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                            ' The Cap1 path uses the same price and the same per-day exemption as
                            ' the Cap2 path above, with Cap1 as the day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Simple_DobleUMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > Simple_DobleUMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = Simple_DobleUMA * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - (Simple_DobleUMA * .Item("19").Cap1)
                                .Item("19").Exento = (Simple_DobleUMA * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With '.item("19")
            End With 'mempleado
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Fills concept 20A and seeds concept 21's day count for the later p_21 step. Entered values
    ''' win; otherwise settlement keys other than F09 prorate PrestacionVacaciones over the days
    ''' since the last anniversary, while F09 reads a fixed day count from FactoresDiferentes. The
    ''' resulting day count is copied to DVACF after any of the branches.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            '
            With mCONCEPTOS

                'se piden manuales las vacaciones
                If .Item("20A").Capturado Then
                    '
                    If Not .Item("20A").Cap1 = 0 Then
                        ' An entered Cap1 is a day count priced at SueldoDiario; with Cap1 at 0,
                        ' Cap2 is taken as the amount.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    '
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    '
                    'proporcion de vacaciones y aguinaldo
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then '--Cuando NO es "Rescision X Convenio",checar si le toca PRIMA VACACIONAL---
                        'buscamos si ya cumplio el año para pagarle vacaciones
                        mCONCEPTOS.Item("21").Cap1 = 0
                        ' Clearing 21's count and flag here is what lets the block at the end copy
                        ' 20A's days into 21 and mark it captured.
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mDiasAguinaldo As Double = 0
                        Dim mFechaAniversario As Date
                        '--Cuando el finiquito NO es rescison por convenio, se paga vacaciones y Aguinaldo a los trabajadores
                        'que tengan un año cumplido al momento del finiquito
                        mFechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mFechaAniversario Then
                            mFechaAniversario = DateAdd(DateInterval.Year, -1, mFechaAniversario)
                        End If
                        '
                        'de acuerdo a lo que dice El art. 76 LFT, Se pagar las vacaciones aun que le falte 1 dia porcumplir el año,es lo que
                        'esta resaltado en amarillo.  TODA LA FUNCION
                        Dim mDias As Integer
                        ' Days are counted inclusively. Example: a start 100 days before FechaBaja
                        ' gives 101 days; with PrestacionVacaciones 12 that is 12 / 365 * 101 =
                        ' 3.32 days, and at wage 400 a Total of about 1328.22.
                        mDias = DateDiff(DateInterval.Day, mFechaAniversario, mFINIQUITO.FechaBaja) + 1
                        Dim mVacacionesDiarias As Double
                        mVacacionesDiarias = (mTRABAJADOR.PrestacionVacaciones / 365)
                        Dim mVacaciones As Double
                        ' mDiasAguinaldo is 0, so mVacaciones holds only the prorated days.
                        mVacaciones = mDiasAguinaldo
                        mVacaciones += mVacacionesDiarias * mDias
                        Dim mTotalVacaciones As Double
                        Dim mTotal20 As Double
                        Dim mPrimaVac As Double

                        'total de vacaciones
                        mTotalVacaciones = mVacaciones * mTRABAJADOR.SueldoDiario
                        'se suman las vacaciones
                        mTotal20 = .Item("20A").Total
                        'se calcula la prima vacaional 25%
                        mPrimaVac = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        '
                        .Item("20A").Cap1 = mVacaciones
                        .Item("20A").Total = mTotalVacaciones
                        ' Only this non-F09 branch adds 20A to PGR1; the entered branch and the
                        ' F09 branch leave PGR1 as it was.
                        .Item("PGR1").Total += mTotalVacaciones

                        ' In every branch of this routine 20A is given no exemption, so Gravado
                        ' equals Total.
                        .Item("20A").Exento = 0

                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mAniosTrabajados As Integer
                        Dim mFactoresSA As DataTable
                        Dim mFactorSA As DataRow
                        ' Days worked are divided by 365 in whole years, with a floor of 1.
                        ' Example: 548 days gives 1; 100 days gives 0 and becomes 1.
                        ' Decimal.Truncate leaves the Integer unchanged.
                        mAniosTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mAniosTrabajados = mAniosTrabajados \ 365
                        mAniosTrabajados = Decimal.Truncate(mAniosTrabajados)
                        mAniosTrabajados = IIf(mAniosTrabajados <= 0, 1, mAniosTrabajados)
                        Dim mVacacionesSA As Double = 0
                        ' The lookup uses the company key, the fixed keys SAE and SA and the whole
                        ' years counted above. A Nothing result or a null VACACIONES_DIF leaves 0
                        ' days. Only the first row is read, and a table with no rows makes Rows(0)
                        ' throw, which ends the routine in the Catch before Total, DVACF or
                        ' concept 21 are written.
                        mFactoresSA = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosTrabajados)
                        If Not mFactoresSA Is Nothing Then
                            mFactorSA = mFactoresSA.Rows(0)
                            mVacacionesSA = IIf(Not IsDBNull(mFactorSA("VACACIONES_DIF")), mFactorSA("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = mVacacionesSA
                        ' F09 prices the looked-up days at SueldoDiario. Example: 10 days at 400
                        ' give 4000.
                        .Item("20A").Total = mVacacionesSA * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If 'vacaciones

                ' DVACF receives the day count, not the amount.
                .Item("DVACF").Total = .Item("20A").Cap1
                'cuando existan vacaciones se toma la proporcion para colocarlas en la 21
                If .Item("21").Cap3 = 0 And .Item("21").Capturado = False Then
                    If .Item("21").Cap1 = 0 And .Item("21").Capturado = False Then
                        .Item("21").Cap1 = .Item("20A").Cap1
                        .Item("21").Capturado = True
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Pays concept 20B, the outstanding vacation balance, as days times SueldoDiario, entirely
    ''' taxable and without touching PGR1. The day count comes from Cap1 when captured, or, when
    ''' PagaVac is SI, from the first row of gdtVACACIONESSALDOS for the worker; in any other case
    ''' it is 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                ' The three counters are Integer, so a fractional Cap1 or SALDO is rounded to a
                ' whole day on assignment, with exact halves going to the even number.
                Dim mDaysSaldo As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0
                '
                If .Item("20B").Capturado Then
                    mDaysSaldo = .Item("20B").Cap1
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    '
                    Dim mDTVacaciones() As DataRow
                    ' Single quotes in the worker key are doubled so the key stays one literal
                    ' inside the Select filter.
                    mDTVacaciones = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If Not mDTVacaciones.Length <= 0 Then
                        ' Only the first matching row is used; with no rows the three counters
                        ' stay at 0 and so does Total.
                        mDaysSaldo = mDTVacaciones(0)("SALDO")
                        mPrestacion = mDTVacaciones(0)("PRESTACION")
                        mDuracion = mDTVacaciones(0)("DURACION")
                        '
                        .Item("20B").Cap1 = mDaysSaldo
                        .Item("20B").Cap2 = mPrestacion
                        .Item("20B").Cap3 = mDuracion
                    End If
                End If
                '
                .Item("20B").Cap1 = mDaysSaldo
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion
                ' Example: 6 days at 400 give 2400, all of it Gravado.
                .Item("20B").Total = mDaysSaldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
        Exit Function
    End Function


    ''' <summary>
    ''' Chooses how concept 21 is calculated: it counts as captured when its flag is set or Cap3
    ''' holds a value, which includes the flag p_20A_VacacionesProporcion sets when it copies its
    ''' days into 21; otherwise the proportional routine runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or Not .Item("21").Cap3 = 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

        Exit Function
    End Function

    ''' <summary>
    ''' Fills concept 30 and splits it into exempt and taxable parts without adding to PGR1. Entered
    ''' amounts win; otherwise keys other than F09 prorate PrestacionAguinaldo over the days of the
    ''' leaving year less absences, and F09 reads fixed days from FactoresDiferentes. The exempt
    ''' limit is 30 daily units less what EX30 already exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    ' In the entered branch Cap1 and Cap2 are both amounts, not days; Cap1 wins
                    ' when both are set, and with both at 0 the Total is 0.
                    If Not .Item("30").Cap1 = 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf Not .Item("30").Cap2 = 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'no hay aguinaldo capturado
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim mAguinaldoDiarioProporcion As Double
                        Dim mAguinaldoDias As Integer
                        Dim mFechaAniversario As Date
                        Dim mTotalAguinaldoProporcion As Double = 0
                        Dim mDias As Integer

                        ' Day and month are both 1, so the string parses the same under any
                        ' culture's date order. The year comes from FechaBaja.
                        mFechaAniversario = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        '
                        If mFINIQUITO.FechaIngreso >= mFechaAniversario Then
                            ' A worker who joined during the leaving year is counted from
                            ' FechaIngreso instead of January 1.
                            mFechaAniversario = mFINIQUITO.FechaIngreso
                        End If
                        Dim mDatAusentismos As DataTable
                        mDatAusentismos = mTRABAJADOR.GetAusentismos
                        Dim mTipoAusent As String
                        Dim mAusentRegs() As DataRow
                        Dim mDaysInasist As Integer
                        ' Each matching absence row counts as one day, and only types F, P, X and
                        ' S reduce the count; without an absence table mDaysInasist keeps its
                        ' default of 0.
                        If Not mDatAusentismos Is Nothing Then
                            mTipoAusent = "(fecha_ausentismo>=#" & Format(mFechaAniversario, "MM/dd/yyyy") & "#) AND " &
                                      "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                      "(tipo_ausentismo IN ('F','P','X','S'))"
                            mAusentRegs = mDatAusentismos.Select(mTipoAusent)
                            mDaysInasist = mAusentRegs.Length
                        End If

                        'Si se le pagan vacaciones a los trabajadores, contar con el 55% de aguinaldo "F00" y "F01" (voluntario o sujeto a convenio 
                        'despues de cumplir un año de antiguedad al momento del finiquito. El porcentaje se obtiene de dividir los dias no pagados por 
                        'inasistencias entre 365 dias y 55 dias a proporcional entre los 365 dias del año (55/365 = 0.15068). 
                        'El resultado de los dias proporcionales (0.15068)* el salario de integracion

                        mDias = DateDiff(DateInterval.Day, mFechaAniversario, mFINIQUITO.FechaBaja) + 1 - mDaysInasist
                        ' Example: 181 inclusive days less 6 absence rows leave 175;
                        ' PrestacionAguinaldo 15 gives 15 / 365 * 175 = 7.19 days, and at wage 400
                        ' a Total of about 2876.71. Cap1 keeps the fractional days.
                        mAguinaldoDiarioProporcion = mTRABAJADOR.PrestacionAguinaldo / 365
                        mAguinaldoDias = mDias
                        mTotalAguinaldoProporcion = mAguinaldoDiarioProporcion * mAguinaldoDias * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = mAguinaldoDiarioProporcion * mAguinaldoDias
                        .Item("30").Total = mTotalAguinaldoProporcion

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim mAniosTrabajados As Integer
                        Dim mFactoresSA As DataTable
                        Dim mFactorSA As DataRow
                        Dim mDiasAguinaldo As Integer
                        ' Same years-worked rule as in p_20A: whole years and a floor of 1.
                        mAniosTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mAniosTrabajados = mAniosTrabajados \ 365
                        mAniosTrabajados = Decimal.Truncate(mAniosTrabajados)
                        mAniosTrabajados = IIf(mAniosTrabajados <= 0, 1, mAniosTrabajados)
                        mDiasAguinaldo = 0
                        ' Same FactoresDiferentes lookup as p_20A_VacacionesProporcion, read from
                        ' AGUINALDO_DIF into an Integer, so a fractional value is rounded; Nothing
                        ' or null gives 0 days.
                        mFactoresSA = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosTrabajados)
                        If Not mFactoresSA Is Nothing Then
                            mFactorSA = mFactoresSA.Rows(0)
                            mDiasAguinaldo = IIf(Not IsDBNull(mFactorSA("AGUINALDO_DIF")), mFactorSA("AGUINALDO_DIF"), 0)
                        End If
                        ' Example: 15 looked-up days at wage 400 give Cap1 15 and Total 6000.
                        .Item("30").Cap1 = mDiasAguinaldo
                        .Item("30").Total = mDiasAguinaldo * mTRABAJADOR.SueldoDiario

                    End If
                End If 'aguinaldo capturado

                Dim mTotal30 As Double
                ' The yearly limit is 30 daily units, reduced by EX30's annual accumulation and
                ' floored at 0. Example: a unit of 100 gives 3000; with 1000 already exempt 2000
                ' remains, so a Total of 2876.71 splits into 2000 exempt and 876.71 taxable.
                mTotal30 = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                mTotal30 -= mANUALES.Item("EX30").AcumuladoAnual
                mTotal30 = IIf(mTotal30 < 0, 0, mTotal30)
                ' Because the limit was floored at 0, these three branches cover every case: above
                ' the limit, within it, or no limit left.
                If .Item("30").Total > mTotal30 And mTotal30 > 0 Then
                    .Item("EX30").Total = mTotal30
                    .Item("30").Exento = mTotal30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mTotal30 And mTotal30 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mTotal30 = 0 Then
                    ' With the yearly limit used up nothing more is exempt and the whole Total is
                    ' taxable.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
        Exit Function
    End Function


    ''' <summary>
    ''' Fills concept 32 and its Cap1 day count without setting Exento or Gravado;
    ''' c_EXENTOS_INDEMNIZACION_ runs after 32, 32A, 32B and 33 in ProcesarCalculoFiniquito.
    ''' Settlement key F05 is handled apart: it ignores the captured flag and prices days with Cap3
    ''' instead of SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32") 'FINIQUITO :: Indemnizacion FINIQUITOS CAPTURADOS, da click en el recuadro verde para que se muestre su correspondiente campo de captura
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 is days priced at SueldoDiario, Cap2 and Cap3 are amounts, checked in
                    ' that order; all zero gives 0.
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario 'Convertimos los días a Pagarse analizando el reglamento N8 inciso k) a la cantidad de Pesos
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then 'CUANDO NO ES UN FINIQUITO CAPTURADO Generado Automático
                        ' The first nonzero settlement value wins, in the order AntiguedadMonto,
                        ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. With all four at
                        ' 0 neither Cap1 nor Total is written, so both keep whatever they held.
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            'indemnizacion proporcional
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then

                            ' Months count as 30 days. Example: 3 months give Cap1 90 and, at wage
                            ' 400, Total 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias ': Dias de Indemnizacion Por Año (Ley 2023 = 20. Ley 1969 = 90)
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If

                    Else
                        'CUANDO SÍ ES UN FINIQUITO CAPTURADO Generado Automático
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            'indemnizacion proporcional
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3 'Convierte el monto Calculado a su equivalente en Días. EJ. 137637.40 / 20 = 6881.87
                            .Total = mFINIQUITO.AntiguedadMonto ' 137637.40

                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then ' Convierte Meses a Días
                            .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Total = mFINIQUITO.AntiguedadMeses * 30 * .Cap3 ' Convierte Meses a Días

                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias ': Dias de Indemnizacion Por Año (Ley 2023 = 20. Ley 1969 = 90)
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3 'Convierte Dias a monto en Pesos el cual dividio al revés para obtener el mismo valor en Días

                        ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3

                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Fills concept 32A as a day count priced at SueldoDiario, leaving here fully taxable. A
    ''' captured entry sets the years from Cap1 and Total from Cap2, but when the key is F03 or the
    ''' worker's Antiguedad is 15 or more the day count and Total are recomputed even for a captured
    ''' entry.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mSimple_DobleUMA As Double
            mSimple_DobleUMA = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim lAnios As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                lAnios = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' AntiguedadDias / 365 is rounded up when its fraction is 0.49 or more, and
                ' otherwise keeps its fraction. Example: 2010 days give 5.51, which becomes 6;
                ' 2000 days give 5.48, which stays 5.48.
                lAnios = mFINIQUITO.AntiguedadDias

                lAnios = lAnios / 365
                If lAnios - Decimal.Truncate(lAnios) >= 0.49 Then
                    lAnios = Decimal.Truncate(lAnios) + 1
                Else
                    lAnios = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            If lAnios > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 is years * Antiguedad * 365. Example: 6 years and Antiguedad 15 give 6
                    ' * 5475 = 32850, and Total is SueldoDiario * 32850.
                    mCONCEPTOS.Item("32A").Cap1 = lAnios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                ' When both F03 and Antiguedad 15 or more hold, this second block only rewrites
                ' the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = lAnios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is reset to 0 on every path, so 32A leaves here entirely taxable.
            mCONCEPTOS.Item("32A").Exento = 0

            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 32B is written only when captured, taking Cap1 as the amount; otherwise
                ' its Total stays as it was.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Fills concept 33 by pricing days at SueldoDiario capped at twice the daily unit, UMA_Diario
    ''' when AplicaUma is SI and SalarioMinimoDf otherwise. Entered Cap1 days or a Cap2 amount win;
    ''' uncaptured, the value is set only for key F03 or Antiguedad 15 or more, and is left
    ''' unchanged in other cases. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mSimple_DobleUMA As Double
            mSimple_DobleUMA = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then 'Permite traer los precargados para Cap1 y Cap2
                If Not mCONCEPTOS.Item("33").Cap1 = 0 Then

                    ' Example: a unit of 250 gives a daily ceiling of 500; a wage of 600 is priced
                    ' at 500, a wage of 400 at 400.
                    If mTRABAJADOR.SueldoDiario > mSimple_DobleUMA * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSimple_DobleUMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else 'Cálculo sin Capturar toma valores por default
                '                TAbla 3 es la gestion de prima de antiguedad, para unificar codigo y lograr un solo cálculo indistintamente de la cantidad a mostrar
                Dim mAntig As Double = 0


                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' Antiguedad is rounded to whole years, up when the fraction is 0.49 or more
                    ' and down otherwise; unlike 32A no fraction is kept. Example: 7.49 becomes 8
                    ' and 7.48 becomes 7.
                    mAntig = mFINIQUITO.Antiguedad
                    If mAntig - Decimal.Truncate(mAntig) >= 0.49 Then
                        mAntig = Decimal.Truncate(mAntig) + 1
                    Else
                        mAntig = Decimal.Truncate(mAntig)
                    End If

                    If mTRABAJADOR.SueldoDiario > mSimple_DobleUMA * 2 Then ''B2a
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Cap1 holds PrimaAntiguedad and Total is daily rate * PrimaAntiguedad *
                        ' years. Example: rate 400, PrimaAntiguedad 12 and 8 years give 38400.
                        mCONCEPTOS.Item("33").Total = (mSimple_DobleUMA * 2) * mFINIQUITO.PrimaAntiguedad * mAntig
                    Else ''B2b
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntig
                    End If
                End If

                'Con los valores default precargados se aplica la lógica
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' This block repeats the F03 computation for workers with Antiguedad 15 or
                    ' more; when both hold it rewrites the same values.
                    mAntig = mFINIQUITO.Antiguedad
                    If mAntig - Decimal.Truncate(mAntig) >= 0.49 Then
                        mAntig = Decimal.Truncate(mAntig) + 1
                    Else
                        mAntig = Decimal.Truncate(mAntig)
                    End If

                    If mTRABAJADOR.SueldoDiario > mSimple_DobleUMA * 2 Then ''B2a
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mSimple_DobleUMA * 2) * mFINIQUITO.PrimaAntiguedad * mAntig
                    Else ''B2b
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntig

                    End If

                End If
            End If 'mCONCEPTOS.Item("33").Capturado

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' An entered Cap1 replaces Total; uncaptured, the Total already on the item is
                ' used.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                ' Whatever Total results is added to PGR1 and marked fully taxable.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

        Exit Function
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' An entered Cap2 wins over Cap1, and the result is copied into 53E;
                    ' uncaptured, the existing Total is used and 53E is left alone.
                    If Not .Item("41A").Cap2 = 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                ' The Total is added to PGR1 and is entirely taxable.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

        Exit Function
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 is a day count priced at SueldoDiario. Example: 2 days at 400 give 800,
                    ' which is added both into 40B's Total and to PGR1.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' When captured, 41C is added to item 40B, so a captured 40B is kept. PGR1
                    ' already received 40B's own Total when p_40B ran earlier.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                ' Uncaptured, the existing 41C Total is still added to PGR1.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

        Exit Function
    End Function

    ''' <summary>
    ''' Fills concept 44 as wholly exempt and sets EX44 to its exempt amount.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 instead of replacing it, so this routine
    ''' has to run first or EX44 loses 44A's share when this one overwrites it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' Entered values take the first nonzero of Cap1, Cap2 and Cap3 as the amount;
                    ' all zero gives 0.
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Uncaptured, the amount is the saldo 54 balance plus the current concept 42
                    ' Total, both exempt. Example: balance 5000 and 42 at 300 give 5300. Without a
                    ' 54 balance, 42 is added onto whatever Total and Exento already held.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Mirrors p_44_LiquidacionFondoAhorroTrabajador using saldo 54A and concept 42, but
            ' accumulates into EX44.
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' Adding here keeps 44's exempt amount in EX44. Example: EX44 5300 from 44 and
                    ' 4300 here give 9600.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Computes concept 45 and puts its exempt split on concept 49 and EX49 rather than on 45
    ''' itself; d_53_VALES_DESPENSA_FIN later copies 45's Total. The day basis comes from DVIG or
    ''' DNOM plus SEPD and DPEND, and the exempt limit is one daily unit per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTopeExento As Double
        Dim mDiasVales As Integer
        Try
            With mCONCEPTOS
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                ' Day basis: DNOM when it is nonzero, otherwise DVIG; with both at 0 it stays 0.
                If Not .Item("DVIG").Total = 0 And .Item("DNOM").Total = 0 Then
                    mDiasVales = CInt(.Item("DVIG").Total)
                ElseIf .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                    mDiasVales = CInt(.Item("DNOM").Total)
                ElseIf Not .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                    mDiasVales = CInt(.Item("DNOM").Total)
                End If
                ' SEPD and DPEND are added and the sum is rounded to a whole day.
                mDiasVales = CInt(mDiasVales + .Item("SEPD").Total + .Item("DPEND").Total)

                ' Multiplying by 30 and then dividing by 30 leaves unit * days. Example: a unit of
                ' 100 and 15 days give a limit of 1500.
                mTopeExento = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mTopeExento = mTopeExento / 30 * mDiasVales

                Dim mTotalVales As Double = 0
                .Item("45").Total = mTotalVales
                If .Item("45").Capturado Then
                    ' An entered Cap1 is the amount and is wholly exempt, with no limit applied.
                    mTotalVales = .Item("45").Cap1
                    .Item("45").Total = mTotalVales
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mTotalVales
                    .Item("49").Exento = mTotalVales
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim mFactorVales As Double
                    ' Workers whose TipoTrabajador starts with S use ValesDespensaSp, all others
                    ' ValesDespensaCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFactorVales = gPARAMS02.ValesDespensaSp
                    Else
                        mFactorVales = gPARAMS02.ValesDespensaCp
                    End If
                    ' Example: wage 400, 15 days and factor 0.1 give 600; under a limit of 1500
                    ' all 600 is exempt, while a limit of 500 would leave 100 taxable on concept
                    ' 49.
                    mTotalVales = mTRABAJADOR.SueldoDiario * mDiasVales * mFactorVales
                    .Item("45").Total = mTotalVales
                    Dim mExento As Double = IIf(.Item("45").Total <= mTopeExento, .Item("45").Total, mTopeExento)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mExento
                    .Item("49").Exento = mExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Fills concept 45A, entirely taxable and added to PGR1, only when captured; uncaptured it
    ''' stays at the 0 set first and adds nothing to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim mDiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Period days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. Example: 15 + 0 + 0 +
                ' 0 - 1 + 0 = 14.
                Dim mDiasPeriodo As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasPeriodo -= .Item("DAUS").Total
                mDiasPeriodo += .Item("DIASO").Total

                Dim mDiasMensual As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDiasMensual -= mANUALES.Item("DAUS").AcumuladoMensual
                mDiasMensual += mANUALES.Item("DIASO").AcumuladoMensual

                ' The ceiling is 30 daily units rounded to a whole amount.
                Dim mTope As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mTope = Math.Round(mTope, 0)

                If .Item("45A").Capturado Then
                    ' An entered Cap2 is taken as is, without the ceiling; otherwise Cap1 is a
                    ' monthly amount prorated over the period days and then capped. Example: Cap1
                    ' 3000 over 14 days gives 1400.
                    If Not .Item("45A").Cap2 = 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * mDiasPeriodo
                        If .Item("45A").Total > mTope Then
                            .Item("45A").Total = mTope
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
        Exit Function
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Entered values take the first nonzero Cap; all zero gives 0.
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf Not mSALDOS("64") Is Nothing Then
                    ' Uncaptured, the saldo 64 balance is used when present; without it Total is
                    ' left unchanged. Nothing here is marked exempt or added to PGR1.
                    .Total = mSALDOS("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                ' Only an entered value writes 49Z, taking the first nonzero Cap; uncaptured,
                ' Total is left as it was.
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                             ByVal AplicaPagoSubs As Boolean)
        Try
            ' Delegates the whole settlement tax calculation to
            ' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the AplicaPagoSubs flag; being
            ' Overridable, a derived class can replace this step.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The deduction is an entered Cap1 or else a copy of concept 45's Total, so it
                ' depends on p_45_ValesDespensa_FIN having run first.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ' A negative 45 Total gives a deduction of 0.
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' The annual accumulation of 54B is what has already been returned this year and is
            ' subtracted below.
            Dim mAcumulado As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf Not mSALDOS("54") Is Nothing Then
                    ' Uncaptured, the amount is saldo 54 plus twice concept 42, less 54B's annual
                    ' accumulation, plus saldo 54A when present. Example: 5000 + 2 * 300 - 1000 +
                    ' 4000 = 8600. Without a 54 balance, Total is untouched.
                    .Total = mSALDOS("54").Saldo + mCONCEPTOS.Item("42").Total * 2 - mAcumulado
                    If Not mSALDOS("54A") Is Nothing Then .Total += mSALDOS("54A").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mSimple_DobleUMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Concept 58 starts at 0, so with no entry and DVIG at 0 it stays 0.
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf Not .Item("DVIG").Total = 0 Then
                    ' And binds tighter than Or, so the flat CuotaSindicalMonto applies either to
                    ' a category S worker of a company outside the listed keys when the parameter
                    ' is nonzero, or to any worker of company 005 whose branch key is not 005.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And
                       (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And
                        mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                        mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And
                        mTRABAJADOR.ClaveCompania.Trim <> "009") Or
                       mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 pays 3 percent of SueldoDiario per DNOM day. Example:
                            ' 400 * 0.03 * 15 = 180.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' Company 009, with DNOM days, is charged twice CuotaSindicalMonto
                            ' less what 58A accumulated this month.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only category S workers of companies 009 or 012 with at least one DNOM day
                ' qualify; AndAlso skips the second test for other companies.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso
                   (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
                        .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same qualifying workers as 58A.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso
                   (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
                        ' Uncaptured, the monthly charge is topped up to 5. Example: 2 already
                        ' charged gives 3; at 5 or more Total is left unchanged.
                        .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 66 is charged only when concept 56 has a Total; otherwise it is 0.
                ' ProcesarCalculoFiniquito also calls this only when DVIG is positive.
                If Not .Item("56").Total = 0 Then
                    If .Item("66").Capturado Then
                        If Not .Item("66").Cap1 = 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf Not .Item("66").Cap2 = 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf Not .Item("66").Cap3 = 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached only when all three Caps are 0, so Total becomes 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' Uncaptured, the bimester is topped up to PolizaSeguroInfonavit. Example:
                        ' a policy of 300 with 100 accumulated gives 200.
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                    Else
                        .Item("66").Total = 0
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only an entered Cap1 writes 99; otherwise its Total stays as it was.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mFechaIni As Date
                Dim mFechaFin As Date
                Dim mDatAusentismos As DataTable
                Dim mFiltro As String
                Dim mDias As Integer = 0
                ' Counts days of absence type I; an entered Cap1 wins.
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' The window is the cut-off range when TipoCorteIncapacidades is A, and the
                    ' period range otherwise.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaIni = mPERIODO.FechaCorteInicial
                        mFechaFin = mPERIODO.FechaCorteFinal
                    Else
                        mFechaIni = mPERIODO.FechaInicial
                        mFechaFin = mPERIODO.FechaFinal
                    End If
                    ' When FechaUltimoMov falls inside the window, counting starts there. Example:
                    ' window day 1 to day 15 with FechaUltimoMov on day 8 counts rows from day 8
                    ' to day 15.
                    If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                        mFechaIni = mTRABAJADOR.FechaUltimoMov
                    End If
                    mDatAusentismos = mTRABAJADOR.GetAusentismos
                    If Not mDatAusentismos Is Nothing Then
                        mFiltro = "(fecha_ausentismo>=#" & Format(mFechaIni, "MM/dd/yyyy") & "#) AND " &
                                  "(fecha_ausentismo<=#" & Format(mFechaFin, "MM/dd/yyyy") & "#) AND " &
                                  "(tipo_ausentismo IN ('I'))"
                        ' Each matching row is one day; without an absence table mDias stays 0.
                        mDias = mDatAusentismos.Select(mFiltro).Length
                    End If
                    .Item("DINCAP").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                                  ByVal mPERIODO As CLS_PERIODO,
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mFaltas As Integer = 0
                ' An entered Cap1 wins; otherwise the count is made only when PagoVigencia is NO,
                ' and with any other setting DIASF is left untouched.
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFiltro As String
                    Dim mFechaIni As Date
                    Dim mFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaIni = mPERIODO.FechaCorteInicial
                        mFechaFin = mPERIODO.FechaCorteFinal
                    Else
                        mFechaIni = mPERIODO.FechaInicial
                        mFechaFin = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                        mFechaIni = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Rows match on column cve146 by worker key, with single quotes doubled so the
                    ' key stays one literal.
                    mFiltro = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                    mFaltas = MOD_TABLAS.gdtFALTAS.Select(mFiltro).Length
                    ' Workers of ClaveTipoNomina 1 are limited to 6 days.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mFaltas > 6 Then
                        mFaltas = 6
                    End If
                    ' The count goes to both Cap1 and Total, so later steps see it as if entered.
                    .Item("DIASF").Cap1 = mFaltas
                    .Item("DIASF").Total = mFaltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Worked days are DiasTrabajados less DVAC, floored at 0, unless Cap1 or the captured flag
    ''' supplies the value.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A nonzero Cap1 counts as an entry even without the Capturado flag.
                If Not .Item("DVIG").Cap1 = 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                        ' With PagoConfianza, workers other than SA in a month-end period are
                        ' limited to 15 when the period has at least 15 days and DiasTrabajados
                        ' exceeds 15. Example: 16 worked and 3 vacation days give 12 instead of
                        ' 13.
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
                ' The floor also applies to an entered value.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal into DAUS and subtracts them from DVIG, floored at 0. It therefore has to
    ''' run after DVIG is set, and running it twice subtracts twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDatAusentismos As DataTable
        Dim mFiltro As String
        Dim mDias As Integer
        Try
            With mCONCEPTOS
                Dim mMesAnterior As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                Dim mAnioAnterior As Integer = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
                If mMesAnterior <= 0 Then
                    mMesAnterior = 12
                    mAnioAnterior = mAnioAnterior - 1
                End If
                Dim mFechaIni As Date = CDate("23/" & CStr(mMesAnterior) & "/" & CStr(mAnioAnterior))
                Dim mFechaFin As Date = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)
                mDatAusentismos = mTRABAJADOR.GetAusentismos
                If Not mDatAusentismos Is Nothing Then
                    mFiltro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " &
                              "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " &
                              "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    ' Each matching row is one day.
                    mDias = mDatAusentismos.Select(mFiltro).Length
                End If
                ' mDias defaults to 0, so without an absence table DAUS becomes 0 and DVIG is
                ' unchanged.
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = mDias
                ' Example: DVIG 15 and 3 absence rows give 12; 20 rows would give -5, floored to
                ' 0.
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounds the net to a whole amount and books the difference as REDO inside DEDU,
                ' so PERC - DEDU equals the rounded TOTA. Example: PERC 10000.40 and DEDU 1234.00
                ' give 8766.40, TOTA 8766, REDO 0.40 and DEDU 1234.40.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode sends exact halves to the even number, so 8766.50
                ' becomes 8766 and 8767.50 becomes 8768.
                Dim mTotalRedondeado As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedondeo As Double = .Item("TOTA").Total - mTotalRedondeado
                ' Rounding REDO to cents drops the floating-point residue of the subtraction.
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mTotalRedondeado
                ' When the net rounds up REDO is negative and DEDU shrinks. Example: 8766.60 gives
                ' TOTA 8767, REDO -0.40.
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
        Exit Function
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_, which receives the concepts
            ' after 32, 32A, 32B and 33 have been filled.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order: day counters, then perceptions,
    ''' perception subtotals, saldos and deductions, tax, further deductions, provisions and final
    ''' totals. Every step writes into the shared mCONCEPTOS and several read items filled earlier,
    ''' so moving a step changes results. LiqPrestamos reaches fnAplicaSaldoSyDeducciones and
    ''' mFINIQUITO.AplicaPagoSubs reaches the tax step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO,
                                       ByVal LiqPrestamos As Boolean)
        Try

            'ASIGNAR VARIABLES GLOBALES
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day counters run before any amount, since the routines of this class read DVIG,
            ' DNOM, DVAC, DAUS, SEPD, DPEND and DIASO.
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

            ' SEPD is computed only for SEMANAL periods whose TipoNomina is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '------PERCEPCIONES CONSTANTES---------------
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
            ' p_10_HORAS_EXTRAS_FIN and several later steps add into PGR1, so each must run once
            ' and before c_PGR1_PERCEPCION_GRAVADA_.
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

            ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, because it may
            ' copy its days into 21 and mark 21 captured.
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
            ' p_30_AguinaldoProporcion reads mANUALES for the EX30 exemption already used this
            ' year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concepts 32, 32A, 32B and 33 are filled first so that c_EXENTOS_INDEMNIZACION_ sees
            ' all of them.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 40B runs after 40, and 41C runs after 40B because it adds its amount into 40B's
            ' Total.
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN fills 45 and 49 before p_45A runs and before
            ' d_53_VALES_DESPENSA_FIN copies 45 into the deduction.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Perception subtotals are taken only after every perception routine has written its
            ' Total and its PGR1 share.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after the perception subtotals and fnAplicaSaldoSyDeducciones, with the
            ' settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit, and d_66_SEGURO_VIVIENDA_FIN_ further down, are skipped when
            ' there are no worked days.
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
            ' Provisions are computed after all deductions, then PERC is recomputed before DEDU
            ' and the final payment steps.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
