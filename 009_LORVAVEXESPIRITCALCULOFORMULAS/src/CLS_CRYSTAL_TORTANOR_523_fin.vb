' Computes the concepts of an employment settlement for one worker: day counts from absence
' records, earnings split into exempt and taxable parts, deductions, provisions and a rounded net
' amount. Every method reads and writes entries by key in the concept collection it is passed.
' Many also read global parameters in MOD_GLOBAL.gPARAMS02 and global tables such as gdtFALTAS, so
' one method's output is often another's input (DVAC, 42, EX44, EX10, concept 21).
' ProcesarCalculoFiniquito runs these methods and inherited ones in a fixed order, and that order
' makes the hand-offs work. Each method catches its own exceptions and shows them in a message
' box, so a failure leaves partial values and the sequence goes on.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

''' <summary>
''' Settlement variant of CLS_CRYSTAL_TORTANOR_523. Each method reads and writes concept entries by key
''' in the shared collection it is given. Several methods add their taxable part into PGR1 instead
''' of assigning it, so the call order decides the final PGR1. The methods are declared as Function
''' but return no value, so callers use them as procedures.
''' </summary>
Public Class CLS_CRYSTAL_TORTANOR_523_fin
    Inherits CLS_CRYSTAL_TORTANOR_523
    Private OPERACION As String

    ''' <summary>
    ''' Splits each overtime concept into an exempt and a taxable part. The exempt limit is the
    ''' daily UMA or minimum wage, chosen per concept by Exento_UMA, times 5 times mNUMHRS10.
    ''' Concepts 17 and 18 share that limit with the exempt amounts already given to 10 and 17,
    ''' which are recorded in EX10 and EX17. Workers paid at or below the minimum wage get the whole
    ''' amount exempt and add nothing to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mPORCENTAJEEX As Double

                '****CALCULO DE LAS HORAS DOBLES
                .Item("10").Total = 0
                ' Clearing 10, 11 and EX10 first means an uncaptured concept ends with a zero
                ' total. It also means EX10 is zero when the 17 and 18 checks below add it to
                ' their own exempt share.
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Concept 10's Cap1 picks the multiplier for every limit in this method: below 9
                ' gives 1, and 9 or more gives 2. With a daily base of 100, Cap1 = 6 gives a limit
                ' of 100 × 5 × 1 = 500, while Cap1 = 9 gives 1000.
                Dim mNUMHRS10 As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)



                ' Capturado is Boolean, and in Visual Basic True converts to -1, so its negation
                ' is 1 and the block runs exactly when the concept is captured. False gives 0 and
                ' skips the block; the same form is used for 11 and 18.
                If -.Item("10").Capturado Then

                    ' Cap1 holds hours and Cap2 a fixed amount, and only one of them may be
                    ' filled. The hourly rate is the daily wage over 8, doubled: a daily wage of
                    ' 400 gives 50 per hour, or 100 doubled, so 3 hours give 300. When both or
                    ' neither are filled, the total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    'CALCULO EXENTO DE LAS HORAS DOBLES
                    mPORCENTAJEEX = IIf(.Item("10").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 5 * mNUMHRS10
                    ' At or below the minimum wage the whole total is exempt and Gravado is zero,
                    ' so PGR1 receives nothing in this branch.
                    If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= mPORCENTAJEEX Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += ((.Item("10").Total / 2))
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise the exempt part is capped at the limit. With a total of 1200
                        ' and a limit of 500, EX10 = 500 and 700 goes to PGR1 and to Gravado.
                        .Item("EX10").Total = mPORCENTAJEEX
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mPORCENTAJEEX)
                        .Item("10").Exento = mPORCENTAJEEX
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'Fin calculo del exento de las horas dobles
                    End If
                End If

                '****CALCULO DE LAS HORAS TRIPLES
                If -.Item("11").Capturado Then
                    ' Triple hours use three times the hourly rate and read only Cap1. None of it
                    ' is exempt, so the whole amount is added to PGR1; a daily wage of 400 gives
                    ' 150 per hour.
                    .Item("11").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'CALCULO DE HRS EXTRAS DESCANSO
                If .Item("17").Capturado Then

                    ' Unlike concept 10, Cap1 here is multiplied by twice the full daily wage
                    ' rather than by an hourly rate, so Cap1 = 1 at a daily wage of 400 gives 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    'CALCULO EXENTO DE LAS HORAS TRABAJADAS EN DOMINGO
                    mPORCENTAJEEX = IIf(.Item("17").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 5 * mNUMHRS10
                    If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= mPORCENTAJEEX Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += ((.Item("17").Total / 2))
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt share is what is left of the limit after EX10. Continuing the
                        ' example, 500 − 150 = 350 is exempt and 800 − 350 = 450 is added to PGR1.
                        .Item("EX17").Total = mPORCENTAJEEX - .Item("EX10").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = mPORCENTAJEEX - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        'Fin calculo del exento de las HRS EXTRAS TRABAJADAS EN DOMINGO
                    End If
                End If

                ' Concept 18 follows the same rules as 17, with the remaining limit reduced by
                ' both EX10 and EX17, so it must be computed after them.
                If -.Item("18").Capturado Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    'CALCULO EXENTO DE LAS HORAS TRABAJADAS EN DOMINGO
                    mPORCENTAJEEX = IIf(.Item("18").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 5 * mNUMHRS10
                    If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mPORCENTAJEEX Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += ((.Item("18").Total / 2))
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Example: a limit of 1000 with EX10 = 300 and EX17 = 400 leaves 300
                        ' exempt for 18. A total of 1000 (half is 500, and 500 + 700 > 1000) then
                        ' adds 700 to PGR1.
                        .Item("EX18").Total = mPORCENTAJEEX - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = mPORCENTAJEEX - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        'Fin calculo del exento de las HRS EXTRAS TRABAJADAS EN DOMINGO
                    End If
                End If


            End With
        Catch ex As Exception
            ' An exception ends the method where it occurs. Totals already written stay in the
            ' collection, and the caller continues with its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    '****************************************************************************
    '***********    p_19_PRIMA_DOMINICAL_FIN_()     CONCEPTO 19    **************
    '****************************************************************************
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Pays the Sunday premium as days × daily wage × gPARAMS02.PrimaDominical. A Cap2 entry is
        ' used directly as the day count and skips the exclusion checks. A Cap1 entry first goes
        ' through the worker type, department, position and Sunday-rest checks. The exempt limit
        ' is one daily UMA or minimum wage per day paid, and only the excess is added to PGR1.
        Try

            With mTRABAJADOR

                With mCONCEPTOS


                    '** BUSCA LA PRIMA DOMINICAL
                    If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0) Or .Item("19").Capturado Then

                        'VERIFICA SI SE DETERMINO POR CLAVE DE TRABAJADOR
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, a daily wage of 400 and a premium factor of 0.25
                            ' give 200. With a base of 100 the limit is 2 × 100 = 200; the total
                            ' is not greater, so all 200 is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical
                            Dim mMONTOEXTRAS2 As Double = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mMONTOEXTRAS2 * .Item("19").Cap2) Then
                                .Item("EX19").Total = mMONTOEXTRAS2 * .Item("19").Cap2
                                ' With a daily wage of 600 the same 2 days give 300, which is
                                ' above the limit of 200. So 200 is exempt and 100 is added to
                                ' PGR1.
                                .Item("PGR1").Total += (.Item("19").Total - (mMONTOEXTRAS2 * .Item("19").Cap2))
                                .Item("19").Exento = mMONTOEXTRAS2 * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then

                            '*: VERIFICA SI SE NO PAGA PRIMA DOMINICAL POR TIPO DE TRABAJADOR
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                ' Exit Function leaves Total, Exento and EX19 as they were before
                                ' this call; only Capturado is cleared.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            '*: VERIFICA SI SE NO PAGA PRIMA DOMINICAL POR DEPARTAMENTO
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            '*: VERIFICA SI SE NO PAGA PRIMA DOMINICAL POR PUESTO
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            'VERIFICAR CUANDO SU DESCANSO ES EL DOMINGO
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                ' Either of the two rest days equal to DOMINGO after trimming
                                ' excludes the worker in the same way as the parameter lists
                                ' above.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same computation and exempt split as the Cap2 branch, with Cap1 as
                            ' the day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical
                            Dim mMONTOEXTRAS2 As Double = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mMONTOEXTRAS2 * .Item("19").Cap1) Then
                                .Item("EX19").Total = mMONTOEXTRAS2 * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - (mMONTOEXTRAS2 * .Item("19").Cap1))
                                .Item("19").Exento = mMONTOEXTRAS2 * .Item("19").Cap1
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


    '****************************************************************************
    '************* p_20A_VacacionesProporcion()  CONCEPTO 20A  *****************
    '****************************************************************************
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Computes proportional vacation days (20A). A captured entry is paid as Cap1 days or a
        ' Cap2 amount. Otherwise the day count comes from the time since the last anniversary, or,
        ' for settlement key F09, from the FactoresDiferentes table, and the result is fully
        ' taxable. The day count is then copied to DVAC. When concept 21 has no entry of its own,
        ' it is also copied into 21.Cap1 with Capturado set, which sends
        ' p_21_PRIMA_VACACIONAL_FIN_ to its captured path.
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    '*: OCURRE CUANDO SE CAPTURA LA CANTIDAD DE VACACIONES A PAGAR
                    If .Item("20A").Capturado Then
                        ' Cap1 takes priority. When it is zero, Cap2 is taken as the amount even
                        ' if it is also zero.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            'CONTROL DE VACACIONES
                            mCONCEPTOS.Item("21").Cap1 = 0
                            ' Clearing concept 21 here lets the check after this If copy the new
                            ' day count into 21, unless 21.Cap3 holds a value.
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim DIAS_NOMINA As Double = 0    'CALCULOS DE DIAS DE VACACIONES NO GOZADOS

                            ' fnUltimoAniversario is inherited. When the separation date falls
                            ' before the date it returns, the start moves back one year so the
                            ' counted span runs forward to the separation date.
                            Dim FechaLimite As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < FechaLimite Then
                                FechaLimite = DateAdd(DateInterval.Year, -1, FechaLimite)
                            End If

                            ' The count is inclusive: a span starting on day 1 and ending on day
                            ' 31 of one month gives 31 days.
                            Dim DIAS_INGRESO As Integer = DateDiff(DateInterval.Day, FechaLimite, mFINIQUITO.FechaBaja) + 1
                            Dim FACTOR_DIARIO As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            ' Example: 12 vacation days a year over 73 counted days give 12 / 365
                            ' × 73 = 2.4 days. At a daily wage of 400, 20A totals 960.
                            DIAS_NOMINA += FACTOR_DIARIO * DIAS_INGRESO

                            Dim mTOTAL1 As Double = DIAS_NOMINA * mTRABAJADOR.SueldoDiario
                            Dim mTOTAL2 As Double = (mCONCEPTOS.Item("20A").Total)
                            Dim mPRIMAVACACIONAL1 As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                            ' Cap1 keeps the fractional day count, which later feeds DVAC and
                            ' concept 21.
                            mCONCEPTOS.Item("20A").Cap1 = DIAS_NOMINA
                            mCONCEPTOS.Item("20A").Total = mTOTAL1

                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            'CONTROL DE VACACIONES
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim DIAS_NOMINA As Double = 0    'CALCULOS DE DIAS DE VACACIONES NO GOZADOS

                            ' ANIOS first holds the inclusive day count from hire to separation
                            ' and becomes a year count only after the division below.
                            Dim ANIOS As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Integer division drops the fraction, so 548 days and 547 days both
                            ' give 1 year.
                            ANIOS = ANIOS \ 365
                            ANIOS = Decimal.Truncate(ANIOS)
                            ' Less than one full year still counts as one year for the factor
                            ' lookup.
                            ANIOS = IIf(ANIOS <= 0, 1, ANIOS)

                            DIAS_NOMINA = 0
                            ' FactoresDiferentes belongs to CLS_FINIQUITO, and only the first row
                            ' of its result is read. A Nothing result leaves zero days. A table
                            ' with no rows makes Rows(0) raise, which the catch reports before 20A
                            ' is written; concept 21 has already been cleared at that point.
                            Dim dtFACTOR As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANIOS)
                            If dtFACTOR IsNot Nothing Then
                                Dim drFACTOR As DataRow = dtFACTOR.Rows(0)
                                ' A DBNull in VACACIONES_DIF gives 0 days. IIf evaluates both
                                ' branches, so the column is read either way.
                                DIAS_NOMINA = IIf(IsDBNull(drFACTOR("VACACIONES_DIF")) = False, _
                                                  drFACTOR("VACACIONES_DIF"), _
                                                  0)

                            End If

                            .Item("20A").Cap1 = DIAS_NOMINA
                            .Item("20A").Total = DIAS_NOMINA * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If

                    ' DVAC is overwritten with the vacation days on every path that reaches this
                    ' line. Later steps that read DVAC, such as p_45A, therefore see 20A's count
                    ' rather than the one counted from absences.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                    ' Both halves test Not Capturado. Together they copy the days only when
                    ' concept 21 has no Cap3, no Cap1 and no captured flag.
                    If (mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado) AndAlso (mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If

                Catch ex As Exception

                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

                End Try
            End With
        End With
    End Function

    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Pays the outstanding vacation balance (20B) at the daily wage, fully taxable. A captured
        ' Cap1 is the balance in days. Otherwise, when the settlement's PagaVac is SI, the
        ' worker's first row in gdtVACACIONESSALDOS supplies balance, entitlement and duration. On
        ' every path Cap1, Cap2 and Cap3 are rewritten from the three locals, so a captured entry
        ' ends with Cap2 and Cap3 at zero.
        Try

            With mCONCEPTOS
                Dim rows() As System.Data.DataRow
                ' These are Integer locals, so a fractional balance is rounded to a whole number
                ' on assignment and 20B always pays whole days.
                Dim VacSaldo As Integer = 0
                Dim VacPrestacion As Integer = 0
                Dim VacDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    VacSaldo = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' The filter matches CLAVE_TRABAJADOR as text. With no matching row, or
                        ' with PagaVac other than SI, all three values stay zero and 20B totals 0.
                        rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If (rows.Length > 0) Then
                            VacSaldo = rows(0).Item("SALDO")
                            VacPrestacion = rows(0).Item("PRESTACION")
                            VacDuracion = rows(0).Item("DURACION")
                            .Item("20B").Cap1 = VacSaldo
                            .Item("20B").Cap2 = VacPrestacion
                            .Item("20B").Cap3 = VacDuracion
                        End If
                    End If

                End If
                .Item("20B").Cap1 = VacSaldo
                .Item("20B").Cap2 = VacPrestacion
                .Item("20B").Cap3 = VacDuracion
                ' Example: a balance of 6 days at a daily wage of 400 gives 2400.
                .Item("20B").Total = VacSaldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception

            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)

        End Try

    End Function

    '****************************************************************************
    ''''    p_21_PRIMA_VACACIONAL_FIN_()   CONCEPTO 21     ''''''''''''''''''
    '****************************************************************************
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Chooses between two inherited calculations. A captured concept 21 or a nonzero Cap3
        ' first stores the worker's f_pvaca in Cap2 and takes the captured path; otherwise the
        ' proportional path runs. p_20A_VacacionesProporcion sets 21.Capturado when it copies its
        ' days, so it must run first for those days to be used.
        Try

            With mCONCEPTOS

                '*** CALCULA PRIMA VACACIONAL SEGUN LA CANTIDAD DE VACACIONES QUE GOCE
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If

            End With
        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try

    End Function


    '****************************************************************************
    '*******************    p_30_Aguinaldo()   CONCEPTO 30     ******************
    '****************************************************************************
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)


        ' Computes the year-end bonus (30) and its exempt share. A captured entry pays Cap1 days
        ' or a Cap2 amount, and 0 if neither is filled. Otherwise the days are days worked this
        ' calendar year times the annual bonus days over 365. For settlement key F09 they come
        ' instead from the AGUINALDO_DIF column of FactoresDiferentes. The exempt limit is 30
        ' daily UMA or minimum wages less what EX30 has already exempted this year, and no taxable
        ' part is added to PGR1 here.
        Try

            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = mTRABAJADOR.SueldoDiario * .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim DIAS_TRABAJADOS As Integer
                    Dim FACTOR_DIARIO As Double
                    Dim MontoAguinaldo As Double
                    Dim FECHA_CORTE_INICIAL As Date


                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        'DETERMINA LA FECHA DE INICIO DEL AÑO DE FORMA NORMAL
                        FECHA_CORTE_INICIAL = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                        '*: VERIFICA SI EL EMPLEADO INGRESE DESPUES DE LA FECHA DE INICIO DEL AÑO
                        If mFINIQUITO.FechaIngreso >= FECHA_CORTE_INICIAL Then
                            ' A hire date within the year starts the count at the hire date
                            ' instead.
                            FECHA_CORTE_INICIAL = mFINIQUITO.FechaIngreso
                        End If

                        '*: CAMBIO PARA CALCULAR AGUINALDO DE TRABAJADORES CON NOMINA DE RETIRO
                        '*: SI LA FECHA DE INGRESO ES POR DEBAJO DEL AÑO ENTONCES USA LA FECHA DE INICIO DE AÑO PARA CALCULAR EL AGUINALDO
                        Dim DIAS_AUSENTISMO As Integer = 0
                        Dim STR_CONSULTA As String
                        Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos

                        If dtAUSENTISMOS IsNot Nothing Then
                            ' Dates between # signs in a DataTable filter are read as
                            ' month/day/year, which is why Format$ uses MM/dd/yyyy. Each matching
                            ' row counts as one day, and only types F, P, X and S reduce the days
                            ' worked.
                            STR_CONSULTA = "(fecha_ausentismo>=#" & Format$(FECHA_CORTE_INICIAL, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format$(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','P','X','S'))"

                            DIAS_AUSENTISMO = dtAUSENTISMOS.Select(STR_CONSULTA).Length

                        End If

                        ' Inclusive span minus absences: 150 days in the span with 4 absences give
                        ' 146 days.
                        DIAS_TRABAJADOS = DateDiff(DateInterval.Day, FECHA_CORTE_INICIAL, mFINIQUITO.FechaBaja) + 1 - DIAS_AUSENTISMO

                        FACTOR_DIARIO = mTRABAJADOR.PrestacionAguinaldo / 365
                        ' Example: 15 bonus days a year over 146 days give 15 / 365 × 146 = 6
                        ' days. At a daily wage of 400 that is 2400, with Cap1 = 6.
                        MontoAguinaldo = DIAS_TRABAJADOS * FACTOR_DIARIO * mTRABAJADOR.SueldoDiario

                        mCONCEPTOS.Item("30").Cap1 = (FACTOR_DIARIO * DIAS_TRABAJADOS)
                        mCONCEPTOS.Item("30").Total = MontoAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim ANIOS As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Same conversion as in concept 20A: integer division keeps whole years,
                        ' so 548 days counts as 1 year.
                        ANIOS = ANIOS \ 365
                        ANIOS = Decimal.Truncate(ANIOS)
                        ANIOS = IIf(ANIOS <= 0, 1, ANIOS)

                        Dim NUM_DIAS_FACTOR As Integer = 0
                        ' Same lookup as in concept 20A, reading AGUINALDO_DIF instead. A Nothing
                        ' result or a DBNull value gives 0 days.
                        Dim dtFACTOR As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANIOS)
                        If dtFACTOR IsNot Nothing Then
                            Dim drFACTOR As DataRow = dtFACTOR.Rows(0)
                            NUM_DIAS_FACTOR = IIf(IsDBNull(drFACTOR("AGUINALDO_DIF")) = False, _
                                              drFACTOR("AGUINALDO_DIF"), _
                                              0)

                        End If

                        .Item("30").Cap1 = NUM_DIAS_FACTOR
                        .Item("30").Total = NUM_DIAS_FACTOR * mTRABAJADOR.SueldoDiario
                    End If

                End If

                '*: CONTROL DE EXENTOS
                Dim mEXENTOACUMULA1 As Double = IIf(.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)
                ' Subtracting the amount already exempted this year under EX30 leaves the room
                ' still available, and a negative result is floored to 0 below. Example: a base of
                ' 100 gives 3000, and 1000 already used leaves 2000.
                mEXENTOACUMULA1 = mEXENTOACUMULA1 - mANUALES.Item("EX30").AcumuladoAnual
                mEXENTOACUMULA1 = IIf(mEXENTOACUMULA1 < 0, 0, mEXENTOACUMULA1)
                ' Continuing: a total of 2400 exceeds 2000, so 2000 is exempt and 400 taxable. A
                ' total at or under the remaining room is fully exempt, and no room left makes the
                ' whole total taxable.
                If .Item("30").Total > mEXENTOACUMULA1 And mEXENTOACUMULA1 > 0 Then
                    .Item("EX30").Total = mEXENTOACUMULA1
                    .Item("30").Exento = mEXENTOACUMULA1
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mEXENTOACUMULA1 And mEXENTOACUMULA1 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mEXENTOACUMULA1 = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    '****************************************************************************
    '*********************  p_32_Indemnizacion          *********************
    '****************************************************************************
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Sets the severance amount (32) and its day count in Cap1; the exempt and taxable parts
        ' are left to the exemption step that runs later. A captured entry pays Cap1 days or a
        ' Cap2 amount, except under settlement key F05, which always goes to the computed branch.
        ' Computed values take the first nonzero source in this order: AntiguedadMonto,
        ' IndemnizacionMeses (30 days each), IndeminizacionDias, AntiguedadDias. If all four are
        ' zero, the entry is left untouched.
        Try
            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is turned back into days by dividing by the daily
                            ' wage: 12000 at 400 a day gives Cap1 = 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            ' Example: 3 months give Cap1 = 90 and, at 400 a day, a total of
                            ' 36000.
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' Under F05 the entry's own Cap3 serves as the daily rate in place of
                        ' SueldoDiario, so Cap3 must be filled before this runs.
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


                End If

            End With
        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try

    End Function


    '****************************************************************************
    '*********************  p_32A_Indemnizacion_20_DIAS_AÑO_    *****************
    '****************************************************************************
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Sets concept 32A either from the settlement's AntiguedadDias converted to years or from
        ' a captured entry, which supplies Cap1 as the year figure and Cap2 as the amount. The
        ' exempt part is always set to 0 at the end, so all of 32A is taxable here.
        Try
            With mCONCEPTOS
                '*: OBTIENE SI APLICA UMA O SMD PARA PRIMA DE ANTIGUEDAD
                Dim mMONTOANTIGUEDAD As Double

                mMONTOANTIGUEDAD = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                Dim mDIASINDEMNIZACION As Double
                '*: OCURRE CUANDO SE CAPTURA LA INDEMNIZACION A PAGAR
                If mCONCEPTOS.Item("32A").Capturado Then

                    mDIASINDEMNIZACION = mConceptos.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    ' Days become years. A fraction of 0.49 or more rounds up to the next whole
                    ' year; otherwise the fractional value is kept. Example: 2010 days give 5.507,
                    ' which rounds to 6, while 2000 days give 5.479, which is kept as is.
                    mDIASINDEMNIZACION = mFINIQUITO.AntiguedadDias
                    mDIASINDEMNIZACION = mDIASINDEMNIZACION / 365
                    If mDIASINDEMNIZACION - Decimal.Truncate(mDIASINDEMNIZACION) >= 0.49 Then
                        mDIASINDEMNIZACION = Decimal.Truncate(mDIASINDEMNIZACION) + 1
                    Else
                        mDIASINDEMNIZACION = mFINIQUITO.AntiguedadDias / 365
                    End If

                End If

                'como estamos proporcionando entra el total que se calculo tomando en cuenta el tiempo laboral
                If mDIASINDEMNIZACION > 0 Then
                    ' For settlement key F03, or when the worker's Antiguedad is 15 or more, Cap1
                    ' becomes the year figure times Antiguedad × 365 and the total is that Cap1 at
                    ' the daily wage. This also replaces a captured Cap2 total. In the other cases
                    ' an uncaptured entry keeps whatever total it already held, and a year figure
                    ' of 0 or less changes nothing.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        mCONCEPTOS.Item("32A").Cap1 = (mDIASINDEMNIZACION * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    '20 dias por año
                    If mTRABAJADOR.Antiguedad >= 15.0 Then
                        ' When both conditions hold, the same values are written twice.
                        mCONCEPTOS.Item("32A").Cap1 = (mDIASINDEMNIZACION * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If


                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)

        End Try

    End Function

    '****************************************************************************
    '******  ASIGNA TOTAL EN CASO DE QUE SE ENCUENTRE PREVIAMENTE CAPTURADO   *****
    '****************************************************************************
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured entry changes 32B, taking its Cap1 as the amount. Otherwise the total
        ' stays as it was, and no exempt split is made here.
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

    '****************************************************************************
    '***********************   p_33_PRIMA_ANTIGUEDAD_    ***********************
    '****************************************************************************
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Pays the seniority premium (33) at the daily wage, capped at twice the daily UMA or
        ' minimum wage as chosen by the entry's AplicaUma. A captured Cap1 is a day count at that
        ' rate, Cap2 is a fixed amount, and neither gives 0. Without an entry, only settlement key
        ' F03 computes it, as rate × the settlement's PrimaAntiguedad × its Antiguedad; other keys
        ' leave 33 unchanged.
        Try
            '*: OBTIENE SI APLICA UMA O SMD PARA PRIMA DE ANTIGUEDAD
            Dim mMONTOANTIGUEDAD As Double

            mMONTOANTIGUEDAD = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS

                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' Example: a base of 100 gives a cap of 200. A daily wage of 400 is above
                        ' the cap, so 12 days pay 12 × 200 = 2400.
                        If mTRABAJADOR.SueldoDiario > mMONTOANTIGUEDAD * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (mMONTOANTIGUEDAD * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * (mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim ANTIGUEDAD_FINIQUITO As Double = mFINIQUITO.Antiguedad


                        If mTRABAJADOR.SueldoDiario > mMONTOANTIGUEDAD * 2 Then
                            .Item("33").Cap1 = ANTIGUEDAD_FINIQUITO
                            ' Example: a rate of 200, PrimaAntiguedad 12 and Antiguedad 5.5 give
                            ' 200 × 12 × 5.5 = 13200, with Cap1 = 5.5.
                            .Item("33").Total = mMONTOANTIGUEDAD * 2 * mFINIQUITO.PrimaAntiguedad * ANTIGUEDAD_FINIQUITO
                        Else
                            .Item("33").Cap1 = ANTIGUEDAD_FINIQUITO
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANTIGUEDAD_FINIQUITO
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    '****************************************************************************
    '************   p_40B_PREMIO_PUNTUALIDAD_A_FIN_  CONCEPTO 40B   *************
    '****************************************************************************
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured Cap1 becomes the punctuality premium. The current 40B total, captured or not,
        ' is added to PGR1 on every call and is fully taxable.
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


    '****************************************************************************
    '************* p_41A_PREMIO_ASISTENCIA_A_FIN_  CONCEPTO 41A  ****************
    '****************************************************************************
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured attendance premium takes Cap2 when it is nonzero, otherwise Cap1, and copies
        ' that total into 53E. As with 40B, the total is added to PGR1 on every call and none of
        ' it is exempt.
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

    '****************************************************************************
    '*************  p_41C_PREMIO_ASISTENCIA_CC_FIN_  CONCEPTO 41C  ****************
    '****************************************************************************
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured Cap1 is a day count at the daily wage, so 2 days at 400 give 800. The same
        ' amount overwrites 40B's total, exempt and taxable values. The 40B amount that reaches
        ' PGR1 therefore depends on whether p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs before or after
        ' this method.
        Try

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
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

    '*****************************************************************
    '******************** p_44_FONDO_AHORRO_  *************************
    '****************************************************************
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' The worker's savings fund (44) is fully exempt. A captured entry takes the first nonzero
        ' of Cap1, Cap2 and Cap3. Otherwise it is the saved balance under key 54, when that entry
        ' exists, plus this period's concept 42 total, so the concept 42 step must run first. EX44
        ' is assigned here and p_44A later adds to it, so this method must run before that one.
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
                    ' When no entry for key 54 is found, 44 keeps its prior total and exempt value
                    ' and the 42 amount is added on top of them.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Example: a balance of 5000 and a 42 total of 200 give 5200 as both total and
                    ' exempt.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Applies the same rules as concept 44 to the company side, reading balance key 54A. It
        ' adds its exempt amount to EX44 instead of assigning it, so EX44 ends as the sum of both
        ' funds only when p_44 ran first in the same pass.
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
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

    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDIASDESPENSA As Integer
        Dim mDIASPROPORCIONAL As Double
        Dim mASISTENCIA_P_SUELDO As Double
        ' Computes grocery vouchers (45) and mirrors them into 49, with the exempt split kept on
        ' 49 and EX49. Days are DNOM when it is nonzero, otherwise DVIG, plus SEPD and DPEND. The
        ' exempt limit is one daily UMA or minimum wage per day. The voucher amount is daily wage
        ' × days × a parameter percentage picked by worker type.
        Try

            With mCONCEPTOS

                mTRABAJADOR.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                mTRABAJADOR.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                '*: OBTIENE DIAS DE DESPENSA
                If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                    ' When both DVIG and DNOM are zero, none of these branches runs and the days
                    ' start at 0.
                    mDIASDESPENSA = CInt(mCONCEPTOS.Item("DVIG").Total)
                ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                    mDIASDESPENSA = CInt(mCONCEPTOS.Item("DNOM").Total)
                ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                    mDIASDESPENSA = CInt(mCONCEPTOS.Item("DNOM").Total)
                End If

                '*: OBTIENE EL TOTAL DE LOS DIAS DE SEPTIMO QUE LO INCLUYEN EN EL PAGO DE LA DESPENSA
                '***************************************************************************************
                mDIASDESPENSA = mDIASDESPENSA + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total


                '*: OBTIENE IMPORTE EXENTO DE LA DESPENSA
                mASISTENCIA_P_SUELDO = IIf(mCONCEPTOS.Item("45").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 30
                ' The limit reduces to base × days: a base of 100 over 15 days gives 1500.
                ' mDIASDESPENSA is an Integer, so fractional SEPD or DPEND values are rounded when
                ' added above.
                mDIASPROPORCIONAL = mASISTENCIA_P_SUELDO / 30 * (mDIASDESPENSA)

                Dim mTOTALDESPENSA As Double = 0
                Dim mVALES_DESPENSA As Double
                ' Concept 45 is cleared before either branch writes it, so a failure further down
                ' leaves it at 0.
                .Item("45").Total = mTOTALDESPENSA

                '*: CALCULA VALE DE DESPENSA CAPTURADO
                If mCONCEPTOS.Item("45").Capturado Then

                    ' A captured Cap1 is the voucher amount, and it counts as fully exempt on 49
                    ' without being checked against the limit.
                    mVALES_DESPENSA = mCONCEPTOS.Item("45").Cap1
                    .Item("45").Total = mVALES_DESPENSA


                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mVALES_DESPENSA
                    .Item("49").Exento = mVALES_DESPENSA
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else

                    '*: NUEVO CALCULO SE TOMA EN CUENTA EL TIPO DE TRABAJADOR

                    '*: OBTIENE EL PORCENTAJE DE VALES DE DESPENSA
                    Dim mPORCIENTOVALES As Double
                    ' Only the first character of the trimmed worker type decides: S selects
                    ' ValesDespensaSp, and anything else selects ValesDespensaCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPORCIENTOVALES = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                    Else
                        mPORCIENTOVALES = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: a daily wage of 400, 15 days and a rate of 0.1 give 600.
                    mTOTALDESPENSA = mTRABAJADOR.SueldoDiario * mDIASDESPENSA * mPORCIENTOVALES

                    .Item("45").Total = mTOTALDESPENSA

                    ' The exempt amount is the smaller of total and limit. A total of 600 against
                    ' 1500 is fully exempt; a total of 2000 would give 1500 exempt and 500 taxable
                    ' on 49.
                    mVALES_DESPENSA = IIf(.Item("45").Total <= mDIASPROPORCIONAL, .Item("45").Total, mDIASPROPORCIONAL)
                    .Item("49").Total = .Item("45").Total

                    .Item("EX49").Total = mVALES_DESPENSA
                    .Item("49").Exento = mVALES_DESPENSA


                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDIASNOMINA As Double
        ' The voucher complement (45A) is fully taxable and is added to PGR1. Only a captured
        ' entry produces an amount: Cap2 as given, or Cap1 treated as a monthly figure prorated to
        ' this period's days and capped at 30 daily UMA or minimum wages. Without an entry the
        ' total is 0, and 0 is added.
        Try


            With mCONCEPTOS
                .Item("45A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                Dim mDIASMES As Double = CDbl(Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)))

                ' Period days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. DVAC is whatever
                ' p_20A left when this runs after it.
                mDIASNOMINA = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                mDIASNOMINA = mDIASNOMINA - mCONCEPTOS.Item("DAUS").Total
                mDIASNOMINA = mDIASNOMINA + mCONCEPTOS.Item("DIASO").Total

                Dim mDIASNOMINAACUMULADOS As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDIASNOMINAACUMULADOS = mDIASNOMINAACUMULADOS - mANUALES.Item("DAUS").AcumuladoMensual
                mDIASNOMINAACUMULADOS = mDIASNOMINAACUMULADOS + mANUALES.Item("DIASO").AcumuladoMensual

                Dim mASISTENCIA_P_SUELDO_M As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 30
                ' Math.Round with 0 digits rounds to the nearest whole number, sending halves to
                ' the even neighbour: 3044.5 becomes 3044 and 3045.5 becomes 3046.
                mASISTENCIA_P_SUELDO_M = Math.Round(mASISTENCIA_P_SUELDO_M, 0)


                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 = 3000 over 15 days gives 3000 / 30 × 15 = 1500, which is
                        ' under the cap of 3000 for a base of 100.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDIASNOMINA
                        If .Item("45A").Total > mASISTENCIA_P_SUELDO_M Then
                            .Item("45A").Total = mASISTENCIA_P_SUELDO_M
                        End If
                    End If

                End If

                '*: ACUMULA CONCEPTO VG PARA PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '****************************************************************************
    '*********************  p_49Y_LiquidacionCajaAhorro      *********************
    '****************************************************************************
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        ' The savings-box payout is a captured Cap1, otherwise the saved balance under key 64 when
        ' present. With neither, 49Y keeps its current total.
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    .Total = .Cap1
                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        ' Interest is set only from a captured Cap1; otherwise 49Z is left as it stands.
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function


    '****************************************************************************
    '********************************    d_51_ISPT()   CONCEPTO 51    ***************************
    '****************************************************************************
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal AplicaPagoSubs As Boolean)
        ' Income tax for the settlement is delegated entirely to
        ' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the subsidy flag it was given. The
        ' method is Overridable, so a subclass can replace it. In ProcesarCalculoFiniquito it runs
        ' after perceptions and their exempt and taxable totals have been gathered.
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    '****************************************************************************
    '*********************      d_53_VALES_DESPENSA_FIN()    CONCEPTO 53(Total) **********************
    '****************************************************************************
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The voucher deduction 53 mirrors concept 45: a captured Cap1, otherwise 45's total, with
        ' a negative 45 total giving 0.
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

    '****************************************************************************
    '*****************    d_54B_DevFondoAhorroTrabajador()   CONCEPTO 54B    **************
    '****************************************************************************
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' The savings-fund return (54B) takes the first nonzero Cap when captured. Otherwise, when
        ' a 54 balance exists, it is both fund balances plus twice this period's 42 total, minus
        ' what 54B has already returned this year. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400.
        Try
            Dim mTOTALANUALFA As Double = mANUALES.Item("54B").AcumuladoAnual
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
                ElseIf mSALDOS.Item("54") IsNot Nothing Then


                    ' Only key 54 is checked for presence. If 54A is missing, reading its Saldo
                    ' raises, the catch reports it, and 54B keeps its prior total.
                    .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - mTOTALANUALFA
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    '****************************************************************************
    '*******************   d_58_CUOTA_SINDICAL_FIN_()  CONCEPTO 58    **********************
    '****************************************************************************
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Union dues (58) are reset to 0, then set from a captured Cap1 when there is one.
        ' Otherwise, when DVIG is nonzero and the worker's CategoriaFactor is S, they are either
        ' the fixed parameter CuotaSindicalMonto or 3% of the daily wage per day. Other
        ' categories, or a DVIG of 0, leave 58 at 0.
        Try

            Dim mMONTOSINDICAL As Double

            With mCONCEPTOS

                '*: OBTIENE SI APLICA EL VALOR DEL SMD O UMA
                mMONTOSINDICAL = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then

                    '*: BUSCA SI EMPLEADOS SON SINDICALIZADOS
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0 Then
                        'CUOTA POR EL MONTO QUE ESTA EN PARAMETROS
                        .Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                    Else

                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Days are DVIG + DPEND − DAUS. At 400 a day and 15 days this gives
                            ' 400 × 0.03 × 15 = 180.
                            Dim mTOTALDIAS As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total

                            'PAGA EL 3 POR CIENTO DEL SUELDO
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mTOTALDIAS)
                        End If

                    End If
                End If


            End With

        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Applies only to company keys 009 and 012, with CategoriaFactor S and at least one DNOM
        ' day. A captured Cap1 is used as given. Otherwise the deduction tops the month up to 69
        ' given what mANUALES has already accumulated this month, so 40 accumulated gives 29. At
        ' 69 or more, or when the conditions fail, 58A is left unchanged.
        Try

            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Same conditions and top-up rule as concept 58A, with a monthly ceiling of 5: 2 already
        ' accumulated gives 3.
        Try

            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    '****************************************************************************
    '*******************   d_66_SEGURO_VIVIENDA_FIN_  CONCEPTO 66  *****************
    '****************************************************************************
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' A captured Cap1 is used directly. Otherwise the deduction tops this bimester's
        ' accumulated amount up to gPARAMS02.PolizaSeguroInfonavit, so a parameter of 15 with 10
        ' accumulated gives 5, and nothing once the ceiling is reached. It reads concept 56's
        ' total, so the credit deduction must be computed first in the same pass.
        Try

            With mCONCEPTOS


                If mCONCEPTOS.Item("56").Total <> 0 Then 'PARA QUE DESCUENTE EL SEGURO DE VIVIENDA, DEBE TENER UN CREDITO ACTIVO
                    If mCONCEPTOS.Item("66").Capturado Then
                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                    Else
                        If (mANUALES.Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit) Then
                            mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - (mANUALES.Item("66").AcumuladoBimestral)
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End If
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    '****************************************************************************
    '******************     c_DINCAP_DiasIncapacidad()  C2    **********************
    '****************************************************************************
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mFECHAS As Date
                    Dim mFECHAI As Date
                    Dim mCANTTDIAS As Integer = 0

                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        'VERIFICAR SI SE TOMARAN LAS FECHAS DE CORTE PARA CONTAR LOS AUSENTISMOS
                        If MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                            ' A TipoCorteIncapacidades of A selects the period's cut dates; any
                            ' other value uses the period's regular start and end.
                            mFECHAI = mPERIODO.FechaCorteInicial
                            mFECHAS = mPERIODO.FechaCorteFinal
                        Else
                            mFECHAI = mPERIODO.FechaInicial
                            mFECHAS = mPERIODO.FechaFinal
                        End If

                        '******************************************************** NUEVO INCIDENCIAS ***************************************************
                        If (mTRABAJADOR.FechaUltimoMov >= mFECHAI And mTRABAJADOR.FechaUltimoMov <= mFECHAS) Then
                            ' A last movement date inside the range moves the start up to that
                            ' date, so days before the worker's latest movement are not counted.
                            mFECHAI = mTRABAJADOR.FechaUltimoMov
                        End If
                        Dim STR_CONSULTA As String
                        Dim dtINCAP As DataTable

                        dtINCAP = mTRABAJADOR.GetAusentismos()
                        If dtINCAP IsNot Nothing Then
                            STR_CONSULTA = "(fecha_ausentismo>=#" & Format$(mFECHAI, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format$(mFECHAS, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('I'))"

                            ' Each matching row counts as one day, and a Nothing table gives 0.
                            mCANTTDIAS = dtINCAP.Select(STR_CONSULTA).Length
                        End If
                        .Item("DINCAP").Total = mCANTTDIAS
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function


    '****************************************************************************
    '******************     c_DIASF_DiasFaltaInjustificada_FIN()  CONCEPTO 3    **********************
    '****************************************************************************
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unexcused absence days come from a captured Cap1 or, only when gPARAMS02.PagoVigencia is
        ' NO, from a count in gdtFALTAS. With any other PagoVigencia value and no capture, DIASF
        ' is left unchanged.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mNUMFALTAS As Integer = 0

                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1

                    ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then


                        Dim mSENTENCIA As String
                        Dim mFECHAS As Date
                        Dim mFECHAI As Date

                        'Si hay diferencia entre la fecha corte y la normal
                        If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHAI = mPERIODO.FechaCorteInicial
                            mFECHAS = mPERIODO.FechaCorteFinal
                        Else
                            mFECHAI = mPERIODO.FechaInicial
                            mFECHAS = mPERIODO.FechaFinal
                        End If

                        '******************************************************** NUEVO INCIDENCIAS ***************************************************
                        If (mTRABAJADOR.FechaUltimoMov >= mFECHAI And mTRABAJADOR.FechaUltimoMov <= mFECHAS) Then
                            mFECHAI = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter uses the worker key alone, so every row of gdtFALTAS for that
                        ' worker is counted; the date range worked out above does not enter the
                        ' query.
                        mSENTENCIA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                        mNUMFALTAS = gdtFALTAS.Select(mSENTENCIA).Length

                        ' Payroll type 1 caps the count at 6, so 8 rows give 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNUMFALTAS > 6 Then
                            mNUMFALTAS = 6
                        End If

                        .Item("DIASF").Cap1 = mNUMFALTAS
                        .Item("DIASF").Total = mNUMFALTAS

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    '****************************************************************************
    '******************     DVIG_DiasTrabajados()   CONCEPTO 9    **********************
    '****************************************************************************
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Worked days (DVIG): a captured entry or any nonzero Cap1 takes priority. Otherwise the
        ' value is the worker's DiasTrabajados less DVAC. With PagoConfianza on, a worker type
        ' other than SA and a month-end period, more than 15 worked days in a period of 15 days or
        ' more is capped at 15 less DVAC. Negative results become 0, and DVAC must already be set.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        '*: DETERMINA SI HAY VALOR CAPTURADO
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1

                            '*: DETERMINA SI SE PERMITE PAGO DE CONFIANZA
                        ElseIf MOD_GLOBAL.gPARAMS02.PagoConfianza Then
                            'VERIFICA PAGO AUTOMATICO PARA TRABAJADORES DE CONFIANZA
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                ' Example: 16 worked days and 2 vacation days in a month-end
                                ' period give 15 − 2 = 13 rather than 14.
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

    '****************************************************************************
    '******************     c_DAUS_DiasAusentismos_FIN()     **********************
    '****************************************************************************
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
        ' DAUS. It then subtracts them from DVIG and floors the result at 0, so DVIG must be
        ' computed first.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    'BUSCA LA CANTIDAD DE DIAS DE AUSENTISMOS DEL PERIODO**************************
                    'la forma de obtener los dias de ausentismos respecto al periodo es la siguente
                    'primer dia del periodo           el periodo se toma del 23 del mes anterior al 22 del mes actual
                    'el resto de dias del periodo es dias ausentismos menos  el dia que se le resto es el periodo + 1
                    Dim mDIASAUSENTISMOS As Integer
                    Dim mFECHAAUSENTISMOI As Date

                    Dim mMES As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString)
                    Dim mAÑO As Integer = CInt(mPERIODO.FechaCorteFinal.Year.ToString)

                    ' Takes the month before the cut end; January rolls back to month 12 of the
                    ' prior year.
                    mMES -= 1
                    If mMES <= 0 Then
                        mMES = 12
                        mAÑO -= 1
                    End If
                    mFECHAAUSENTISMOI = CDate("23/" & mMES & "/" & mAÑO)

                    Dim mFECHAAUSENTISMOF As Date = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                    '******************************************************************************************************************************
                    Dim STR_CONSULTA As String
                    Dim dtAUSENTISMOS As DataTable

                    dtAUSENTISMOS = mTRABAJADOR.GetAusentismos()
                    If dtAUSENTISMOS IsNot Nothing Then
                        ' The query uses the period's FechaCorteInicial and FechaCorteFinal. A
                        ' Nothing table leaves the count at 0.
                        STR_CONSULTA = "(fecha_ausentismo>=#" & Format$(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                        "(fecha_ausentismo<=#" & Format$(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                        "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                        mDIASAUSENTISMOS = dtAUSENTISMOS.Select(STR_CONSULTA).Length

                    End If
                    '*****************

                    .Item("DAUS").Total = 0

                    '*: CALCULA CANTIDAD DE DIAS DE AUSENTISMOS CALCULOS NORMALES
                    .Item("DAUS").Total = mDIASAUSENTISMOS

                    '*: CALCULA DIAS QUE TENDRA EN S05 Y DIASDVIG
                    .Item("DVIG").Total -= .Item("DAUS").Total
                    ' Example: a DVIG of 15 with 3 absences leaves 12, and 20 absences would leave
                    ' 0.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes net pay as PERC − DEDU rounded to whole units. The cents are moved into REDO
        ' and added to DEDU, so PERC − DEDU equals the rounded TOTA.
        Try

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Example: 1234.56 rounds to 1235, REDO = −0.44, and DEDU drops by 0.44.
                ' Math.Round sends halves to the even neighbour, so 1234.5 becomes 1234 with a
                ' REDO of 0.5.
                Dim mTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mREDO As Double = .Item("TOTA").Total - mTOTA
                ' Rounding REDO to two decimals removes the floating-point residue left by the
                ' subtraction.
                mREDO = Math.Round(mREDO, 2)

                .Item("REDO").Total = mREDO

                .Item("TOTA").Total = mTOTA
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    '**********************************************************************************************
    '******************     c_EXENTOS_INDEMNIZACION_()   EXENTI1 - EXENTI2 - EXENTI3      ********
    '****************************************************************************
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Exempt amounts for the severance concepts are computed by
        ' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ on the same collection. In
        ' ProcesarCalculoFiniquito this runs after concepts 32 to 33 have been set.
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs one whole settlement over the shared collections. Day counts come first, then earnings,
    ''' the severance block and its exemptions, and funds and vouchers. Total and taxable
    ''' perceptions follow, then deductions including tax, and finally provisions and totals. The
    ''' order is the contract between steps, because many steps read totals left by earlier ones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mFINIQUITO As CLS_FINIQUITO, _
                                 ByVal LiqPrestamos As Boolean)

        ' Methods of this class catch their own exceptions, so one failing step does not stop the
        ' sequence; this outer handler reports anything that escapes.
        Try

            '******************************************
            '***    INCIDENCIAS
            '******************************************
            Me.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The DVAC counted here is later overwritten by p_20A_VacacionesProporcion with the
            ' settlement's vacation days, so steps between the two see different DVAC values.
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'SEPTIMO DIA  NOMINA CATORCENAL == false
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                ' Seventh-day counting runs only for a period category of SEMANAL.
                Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '******************************************
            '***    PERCEPCIONES
            '******************************************
            '*********SUELDO****************
            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'TIEMPO
            '6.- CUARTOS EXTRAS (OBSOLETO)
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '*: INCISO PARA LIQUIDACION DE INFONAVIT
            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERCEPCIONES VARIAS
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Overtime runs before the Sunday premium. Both only add into PGR1, so their taxable
            ' parts accumulate.
            Me.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '20  VACACIONES
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must come before p_21_PRIMA_VACACIONAL_FIN_, because it writes concept 21's Cap1 and
            ' Capturado, which decide the path taken there.
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '21.-PRIMA_VACACIONAL()
            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '30 AGUINALDO PROPORCIONAL
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            '32.- INDEMNIZACION
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' All severance concepts are set before c_EXENTOS_INDEMNIZACION_ computes their exempt
            ' amounts.
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'EXENTOS

            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ASISTENCIAS BAJAS DE CAUS
            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Concept 42 is computed before the fund payouts, because p_44 and p_44A both add its
            ' total.
            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Runs after p_44 because it adds to the EX44 that p_44 assigns.
            Me.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Fills 45, 49 and EX49 for the steps that follow.
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Interest and savings payouts replace their totals only when captured or, for 49Y,
            ' when a balance exists.
            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '^^^^^^^^^^^^^^^^^^^^^RECALCULA PR892B()^^^^^^^^^^^^^^^^^^^^^^^^^

            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '************  <<<  INCIDENCIAS EXTRAS DETERMINADAS EN MODULO PRESTAMOS A EMPLEADOS  >>> *****
            Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after the perceptions and their exempt and taxable totals are gathered.
            ' AplicaPagoSubs comes from the settlement record.
            Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'actualizado

            ' The credit deduction and the housing insurance run only when worked days remain.
            ' d_66_SEGURO_VIVIENDA_FIN_ follows d_56 because it checks concept 56's total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '****    Conceptos Informativos
            Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is computed again here, after deductions and provisions; it was also computed
            ' once before the tax steps.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)


        End Try


    End Sub


End Class
