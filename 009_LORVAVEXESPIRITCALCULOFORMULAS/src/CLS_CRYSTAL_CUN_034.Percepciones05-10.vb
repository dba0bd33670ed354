' Computes a group of payroll earning concepts for one worker, writing into entries of the concept
' collection keyed by concept code: pending days, a fully exempt reimbursement, two fully taxable
' compensations, a wage-floor top-up, and overtime pay split into exempt and taxable parts. Most
' earning methods use a captured amount from Cap1 when one exists and otherwise derive it, then
' set Exento and Gravado so that Gravado is Total minus Exento. Taxable amounts are also added
' into the running PGR1 or PGR2 totals, and overtime exemptions into EX10, EX17 and EX18 and then
' EXEN. The overtime method first merges adjacent records of the same week, then for each week
' spends an exemption allowance across doubles, holiday, rest-day and fixed hours, using the
' private helpers at the end. Each method catches its own exceptions and shows them in a message
' box, so a failure stops that method's remaining steps without reaching the caller.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.HERRRAMIENTAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.Tablas


Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Clears DPEND and 05 first, so reprocessing never keeps an earlier result. It then picks one
    ''' source in priority order. A captured DPEND uses Cap1 as a day count paid at SueldoDiario. A
    ''' captured 05 uses Cap1 as the amount itself. Otherwise, only when Operacion trimmed is "N",
    ''' the days come from a movement or hire date inside the previous period. A captured DPEND with
    ''' Cap1 zero leaves both at zero and does not fall through to the 05 capture.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal Operacion As String)
        Try

            With mCONCEPTOS

                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If Operacion.Trim = "N" Then
                        ' Applies only to a worker with no earnings in the previous period whose
                        ' last movement is "A" or "R" and is dated within that period.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts calendar days, and the week
                                ' arguments do not affect it. For example, a movement on the 10th
                                ' and a period start on the 16th give 6 days, and 6 × a
                                ' SueldoDiario of 300 = 1800 for 05.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                ' A date after the current period's start gives a negative
                                ' difference, which is clamped to zero days.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same derivation as above, but from FechaIngreso, for a worker whose
                            ' last movement is blank after trimming.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' 05 carries no exempt part, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception

            ' The exception is shown and swallowed; steps after the failing one, including the
            ' Exento and Gravado split, are skipped.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reimbursement 06 takes Cap1 as Total only when captured; otherwise Total keeps whatever
    ''' value it already had, because it is not reset here. The whole Total is then exempt and
    ''' nothing is taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                'INICIALIZACION 
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception

            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compensation 07 takes a captured Cap1 as Total, otherwise keeps the existing Total. The
    ''' amount is added into PGR1 and is entirely taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                'INICIALIZACION 
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is only added to here, never set, so its value builds up across p_07, p_08
                ' and the overtime method.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same handling as 07, for concept 08, also feeding PGR1 as fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                'INICIALIZACION 
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 08A is reset, then a captured Cap1 wins. Otherwise, for an active worker with
    ''' CategoriaFactor "S", it is sixteen days of the UMA or the minimum wage (chosen by the
    ''' concept's AplicaUma) less the total already in concept 31, floored at zero. The result goes
    ''' into PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Inside this inner With, dot-prefixed members refer to the worker, which is why
                ' concept entries are named through mCONCEPTOS. LoadKardexBasico runs on the
                ' worker before any branch.
                With mTRABAJADOR
                    mCONCEPTOS.Item("08A").Total = 0


                    '3.2022  SE ELIMINA A CUCUL TODAVIA NO
                    '4.2022 se vuelve a agregar 
                    'APLICA PARA CUN SE AGREGA 04 DE JULIO 2022

                    .LoadKardexBasico()

                    If mCONCEPTOS.Item("08A").Capturado = True Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    Else
                        If .Activo = True And .CategoriaFactor = "S" Then
                            Dim SALARIO_QUINCENAL As Double

                            'INICIALIZACION
                            If mCONCEPTOS.Item("08A").AplicaUma = "SI" Then
                                ' Example: a UMA_Diario of 100 gives 1600. With concept 31 at
                                ' 1500, 08A becomes 100; with concept 31 at 1700 it would be -100
                                ' and is clamped to 0.
                                SALARIO_QUINCENAL = gPARAMS02.UMA_Diario * 16.0
                            Else
                                SALARIO_QUINCENAL = gPARAMS02.SalarioMinimoDf * 16.0
                            End If

                            ' When concept 31's Total is zero, no top-up is computed and 08A stays
                            ' at the zero set above. Because this reads concept 31's Total, that
                            ' concept must already be computed when this runs.
                            If mCONCEPTOS.Item("31").Total <> 0 Then
                                mCONCEPTOS.Item("08A").Total = SALARIO_QUINCENAL - mCONCEPTOS.Item("31").Total
                                If mCONCEPTOS.Item("08A").Total < 0 Then mCONCEPTOS.Item("08A").Total = 0
                            End If
                        End If
                    End If
                End With
                ' This is back in the outer With, so it refers to the concept collection; 08A adds
                ' to PGR2, not PGR1.
                .Item("PGR2").Total += .Item("08A").Total



                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does nothing when the overtime collection is Nothing. Otherwise it merges the records into
    ''' one per week and splits each week's actual hours into doubles and triples. It prices them
    ''' with the helpers and spends a per-week exemption allowance, SMD5, on doubles, holiday (17),
    ''' rest-day (18) and fixed (10C) hours, in that order. At the end it adds the exempt totals
    ''' into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not IsNothing(mCONCEPTOSHrs) Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        'INICIALIZACION APRA REPROCESO
                        .Item("10").Total = 0
                        ' Only the totals of 10, EX10 and 11 are cleared. The Cap1 and Exento of
                        ' these concepts, and all of 17, 18, 10C, EX17 and EX18, are added to with
                        ' += below, so they start from whatever they held on entry.
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim Exentas As Double()
                        Dim Gravadas As Double()
                        Dim FijasExenta As Double() '10C HORA EXTRA FIJA
                        Dim AcumEX As Double
                        Dim nExentos As Double
                        Dim AcumExUMA As Integer

                        AcumEX = 0
                        ' mNewColHorasExtras will hold one merged record per week, keyed by the
                        ' week number as text.
                        Dim mNewColHorasExtras = New CLS_TIEMPoEXTRA_COLLECTION()
                        Dim mHORASEXTRA As CLS_TIEMPoEXTRA
                        Dim oHORAEXTRA As CLS_TIEMPoEXTRA
                        Dim Semana = 0
                        Dim cont = 0
                        ' cont counts every raw record, not weeks, and later becomes nExentos. A
                        ' record whose week differs from the previous record's starts a new merged
                        ' entry; one with the same week reuses the entry fetched by key. The
                        ' grouping therefore relies on the records of one week being adjacent.
                        For Each mHORASEXTRA In mCONCEPTOSHrs
                            cont = cont + 1
                            If mHORASEXTRA.Semana <> Semana Then
                                oHORAEXTRA = New CLS_TIEMPoEXTRA
                                With oHORAEXTRA
                                    .ClaveConcepto = mHORASEXTRA.Semana.ToString
                                End With
                            Else
                                oHORAEXTRA = mNewColHorasExtras.Item(mHORASEXTRA.Semana.ToString)
                            End If
                            With oHORAEXTRA

                                .DescansoActuales += mHORASEXTRA.DescansoActuales
                                .DescansoAnteriores += mHORASEXTRA.DescansoAnteriores
                                .DescansoTotal += mHORASEXTRA.DescansoTotal

                                .FestivoActual += mHORASEXTRA.FestivoActual
                                .FestivoAnteriores += mHORASEXTRA.FestivoAnteriores
                                .FestivoTotal += mHORASEXTRA.FestivoTotal

                                .HorasExtraActuales += mHORASEXTRA.HorasExtraActuales
                                .HorasExtraAnteriores += mHORASEXTRA.HorasExtraAnteriores
                                .HorasExtraTotales += mHORASEXTRA.HorasExtraTotales
                                .HorasExtra_fijas += mHORASEXTRA.HorasExtra_fijas
                                ' A merged week is truncated if any of its records is;
                                ' ClavePeriodo and Semana come from the last record merged.
                                .IsSemanaTrunca = .IsSemanaTrunca Or mHORASEXTRA.IsSemanaTrunca
                                .ClavePeriodo = mHORASEXTRA.ClavePeriodo
                                .Semana = mHORASEXTRA.Semana
                            End With
                            ' The new entry is added after its first record has been summed into
                            ' it. Later records of the same week change this same object through
                            ' the reference fetched by key.
                            If mHORASEXTRA.Semana <> Semana Then mNewColHorasExtras.Add(oHORAEXTRA)
                            Semana = mHORASEXTRA.Semana
                        Next
                        Semana = 0
                        Dim AcumExe2 As Double
                        Dim SMD As Double
                        ' SMD is the daily base for the exemption cap: the UMA when concept 10 is
                        ' flagged Exento_UMA, otherwise the minimum wage.
                        SMD = IIf(.Item("10").Exento_UMA = True,
                                  gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim SMD5 As Double
                        For Each mHORASEXTRA In mNewColHorasExtras
                            Dim DIAS_A_PAGAR As Integer = 0
                            ' SMD5 is recomputed at the top of every week, so the allowance
                            ' restarts per week. For example, SMD 200 gives 10 × 200 = 2000 when
                            ' the period category starts with "Q", otherwise 5 × 200 = 1000.
                            DIAS_A_PAGAR = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            SMD5 = (SMD * DIAS_A_PAGAR)
                            ' AcumEX, the exempt amount used so far, restarts whenever this
                            ' entry's week differs from the previous one.
                            If mHORASEXTRA.Semana <> Semana Then
                                AcumEX = 0
                            End If
                            nExentos = cont
                            ' Actual hours up to AcumExUMA (9, or 18 for "Q" periods) are doubles,
                            ' and the excess is triples. For example, 12 hours in a non-"Q" period
                            ' give 9 doubles and 3 triples. Only HorasExtraActuales feeds this
                            ' split.
                            AcumExUMA = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)


                            'DOBLES
                            mHORASEXTRA.HorasExtraDobles += IIf(mHORASEXTRA.HorasExtraActuales >= AcumExUMA,
                                                                AcumExUMA, mHORASEXTRA.HorasExtraActuales)
                            'TRIPLES
                            mHORASEXTRA.HorasExtraTriples += IIf(mHORASEXTRA.HorasExtraActuales >= AcumExUMA,
                                                                mHORASEXTRA.HorasExtraActuales - AcumExUMA, 0)


                            ' In a truncated week, the doubles, triples, holiday and rest-day pay
                            ' are all skipped; only the fixed hours below are processed.
                            If mHORASEXTRA.IsSemanaTrunca = Not True Then
                                ' Element 0 is the doubles amount, 1 the exempt part, 2 the
                                ' taxable part, and 3 the running exempt figure that is added to
                                ' AcumEX.
                                Exentas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                                                                                              mHORASEXTRA.HorasExtraDobles,
                                                                                              0,
                                                                                              nExentos, AcumEX, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += mHORASEXTRA.HorasExtraDobles
                                .Item("10").Total += Exentas(0)
                                'CALCULO PARA DETERMINAR LAS HORAS EXENTAS LIMITE IMSS
                                AcumEX += Exentas(3)

                                ' If this week's exempt part reaches the remaining allowance, only
                                ' the allowance is exempted and it drops to zero. Otherwise the
                                ' whole exempt part is taken, the taxable part goes into PGR1, and
                                ' the allowance shrinks. For example, SMD5 1000 and an exempt part
                                ' of 400 leave 600 for holiday, rest-day and fixed hours.
                                AcumExe2 = Exentas(1)

                                'PARA ULTIMA SEMANA DE PAGO
                                If AcumExe2 >= SMD5 Then
                                    .Item("EX10").Total += SMD5
                                    .Item("10").Exento += SMD5
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SMD5 = 0
                                Else
                                    .Item("EX10").Total += Exentas(1)
                                    .Item("PGR1").Total += Exentas(2)
                                    .Item("10").Exento += Exentas(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    'UTILIZADO PARA COMPARAR SI EXISTE MAS LIMITE DE EXENTO EN OUTRA SEMANA PERIODO 
                                    Dim saldo As Double
                                    saldo = SMD5 - Exentas(1)
                                    SMD5 = saldo
                                    SMD5 = IIf(SMD5 <= 0, 0, SMD5)
                                End If

                                ' Triples are fully taxable: the helper puts the whole amount in
                                ' element 2, which feeds PGR1, and 11 keeps no exempt part.
                                Gravadas = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHORASEXTRA.HorasExtraTriples)

                                .Item("11").Cap1 += mHORASEXTRA.HorasExtraTriples
                                .Item("11").Total += Gravadas(0)
                                'PROCESO PGR1
                                .Item("PGR1").Total += Gravadas(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'CABEZA: FESTIVO ACTUAL
                                Exentas = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHORASEXTRA.FestivoActual, 0, nExentos, AcumEX, .Item("17").Exento_UMA)

                                ' For holiday concept 17, element 0 of SUB_FESTIVO_ is the pay,
                                ' element 1 the exempt candidate, and element 3 is added into
                                ' AcumEX.
                                .Item("17").Cap1 += mHORASEXTRA.FestivoActual
                                .Item("17").Total += Exentas(0)
                                'CALCULO PARA DETERMINAR LAS HORAS EXENTAS LIMITE IMSS
                                AcumEX += Exentas(3)

                                'PARA ULTIMA SEMANA DE PAGO 
                                AcumExe2 = Exentas(1)
                                ' And binds tighter than Or, so this reads as: the candidate
                                ' reaches the allowance, or there is allowance left with a nonzero
                                ' 17 Total and holiday hours this week.
                                If (AcumExe2 >= SMD5 Or SMD5 > 0 And .Item("17").Total <> 0 And mHORASEXTRA.FestivoActual > 0) Then

                                    ' With allowance left, the whole candidate is exempted even if
                                    ' it exceeds SMD5, and the allowance is then zeroed. With none
                                    ' left, this branch only recomputes Gravado.
                                    If SMD5 > 0 Then
                                        .Item("EX17").Total += Exentas(1)
                                        .Item("17").Exento += Exentas(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SMD5 = 0
                                    ElseIf .Item("17").Total <> 0 And AcumExe2 > 0 Then
                                        .Item("EX17").Total += 0 'se movio a esta seccion un Paso por semana Review
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SMD5 = 0
                                    End If

                                ElseIf AcumExe2 <> 0 Then
                                    ' Reached only when the candidate is nonzero, below the
                                    ' allowance, and the second condition above fails. The
                                    ' candidate is exempted and the allowance is reduced, floored
                                    ' at zero.
                                    .Item("EX17").Total += AcumExe2
                                    .Item("17").Exento += AcumExe2
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    'UTILIZADO PARA COMPARAR SI EXISTE MAS LIMITE DE EXENTO EN OUTRA SEMANA PERIODO
                                    Dim saldo As Double
                                    saldo = SMD5 - Exentas(1)
                                    SMD5 = saldo
                                    SMD5 = IIf(SMD5 <= 0, 0, SMD5)

                                Else
                                    ' Exempts nothing; it only recomputes Gravado and zeroes the
                                    ' allowance.
                                    If .Item("17").Total <> 0 And AcumExe2 > 0 Then
                                        'Exento 0 en todas las semanas del periodo
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SMD5 = 0
                                    End If
                                End If

                                'CABEZA: DESCANSO ACTUAL
                                Exentas = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHORASEXTRA.DescansoActuales, 0, nExentos, AcumEX, .Item("18").Exento_UMA)

                                ' For rest-day concept 18, element 0 of SUB_DESCANSO_ is the pay.
                                ' The allowance comparison uses element 3, while the amount
                                ' exempted in the partial case is element 1.
                                .Item("18").Cap1 += mHORASEXTRA.DescansoActuales
                                .Item("18").Total += Exentas(0)

                                'CALCULO PARA DETERMINAR LAS HORAS EXENTAS LIMITE IMSS
                                AcumEX += Exentas(3)

                                AcumExe2 = Exentas(3)
                                ' There are three cases. If element 3 is at or above a positive
                                ' allowance, the allowance is exempted and used up. If it is
                                ' positive but below the allowance, element 1 is exempted and the
                                ' allowance reduced. Otherwise nothing is exempted, and if 18 has
                                ' pay, Gravado is recomputed and the allowance zeroed.
                                If AcumExe2 >= SMD5 And SMD5 > 0 Then
                                    .Item("EX18").Total += SMD5
                                    .Item("18").Exento += SMD5
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SMD5 = 0
                                ElseIf AcumExe2 > 0 And SMD5 > 0 And AcumExe2 < SMD5 Then
                                    .Item("EX18").Total += Exentas(1)
                                    .Item("18").Exento += Exentas(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    'UTILIZADO PARA COMPARAR SI EXISTE MAS LIMITE DE EXENTO EN OUTRA SEMANA PERIODO
                                    Dim saldo As Double
                                    saldo = SMD5 - Exentas(1)
                                    SMD5 = saldo
                                    SMD5 = IIf(SMD5 <= 0, 0, SMD5)
                                Else
                                    If .Item("18").Total <> 0 And AcumExe2 >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        SMD5 = 0
                                    End If

                                End If
                            End If


                            'CABECERA: HORAS EXTRA FIJAS
                            FijasExenta = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                                                                                          mHORASEXTRA.HorasExtra_fijas,
                                                                                          0,
                                                                                          nExentos, AcumEX, .Item("10C").Exento_UMA)

                            ' Fixed hours are handled for every week, truncated or not. Their pay
                            ' goes to 10C, and AcumEX grows by the exempt part (element 1). The
                            ' same three-case allowance rule as for rest days applies, with the
                            ' exempt amount posted to EX10 alongside the doubles.
                            .Item("10C").Cap1 += mHORASEXTRA.HorasExtra_fijas
                            .Item("10C").Total += FijasExenta(0)
                            'COMPARADOR PARA CALCULO NOMINA EXPERTI EVITAR SOBREPAGO EXENTO
                            AcumEX += FijasExenta(1)
                            AcumExe2 = FijasExenta(1)

                            If AcumExe2 >= SMD5 And SMD5 > 0 Then
                                .Item("EX10").Total += SMD5
                                .Item("10C").Exento += SMD5
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                SMD5 = 0
                            ElseIf AcumExe2 > 0 And SMD5 > 0 And AcumExe2 < SMD5 Then

                                .Item("EX10").Total += FijasExenta(1)
                                .Item("10C").Exento += FijasExenta(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                'UTILIZADO PARA COMPARAR SI EXISTE MAS LIMITE DE EXENTO EN OUTRA SEMANA PERIODO
                                Dim saldo As Double
                                saldo = SMD5 - FijasExenta(1)
                                SMD5 = saldo
                                SMD5 = IIf(SMD5 <= 0, 0, SMD5)
                            Else

                                If .Item("10C").Total <> 0 And AcumExe2 >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SMD5 = 0
                                End If

                            End If
                            ' Remembers this week so the next entry can be compared for the AcumEX
                            ' restart.
                            Semana = mHORASEXTRA.Semana
                        Next
                        '------------------------------------

                        .Item("EXEN").Total += .Item("EX10").Total
                        ' EXEN is increased rather than set, by EX10 above and by EX17 and EX18
                        ' here, once all weeks are done.
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            Catch ex As Exception

                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Prices triple-time hours at the daily wage over an 8-hour day, times 3 per hour. For
    ''' example, SueldoDiario 400 and 2 hours give 50 × 3 × 2 = 300. The amount goes in elements 0
    ''' and 2, leaving 1 and 3 at zero, and zero or negative hours return four zeros. After an
    ''' exception it shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal Horas As Double) As Double()

        Try
            Dim Resultados(0 To 3) As Double


            With mTRABAJADOR
                If Horas > 0 Then
                    Resultados(0) = ((.SueldoDiario / 8.0) * 3.0) * Horas
                    Resultados(2) = Resultados(0) 'Se manda a percepciones gravables
                    Resultados(2) = Resultados(0) 'Se maneja monto de gravado
                End If

                Return Resultados
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double-time hours at the daily wage over 8, times 2 per hour, and splits the amount
    ''' into exempt and taxable parts capped by SMD5. SMD5 is the base (the UMA when ExentoUMA is
    ''' set, else the minimum wage) times 10 for "Q" periods or 5 otherwise. Of the five elements it
    ''' returns, 0 is the amount, 1 exempt, 2 taxable, and 3 the exempt accumulated with AcumEx;
    ''' zero hours return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim mETrab As CLS_TRABAJADORc
            Dim mETPeriodo As CLS_PERIODO
            Dim Resultados(0 To 4) As Double
            Dim SMD, DIAS_A_PAGAR As Double
            Dim SMD5 As Double

            With mTRABAJADOR
                mETrab = mTRABAJADOR
                mETPeriodo = mPERIODO

                If Horas > 0 Then


                    SMD = IIf(ExentoUMA = True,
                                  gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    DIAS_A_PAGAR = IIf(Mid(mETPeriodo.Categoria, 1, 1) = "Q", 10, 5)

                    SMD5 = (SMD * DIAS_A_PAGAR)

                    Resultados(0) = ((.SueldoDiario / 8) * 2) * Horas

                    ' A worker earning no more than the minimum wage has the whole amount exempt
                    ' and nothing taxable; above it, half is exempt up to SMD5. For example,
                    ' SueldoDiario 400 and 6 hours give 50 × 2 × 6 = 600, and half is 300. That is
                    ' under an SMD5 of 1000, so 300 is exempt and 300 taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Resultados(1) = Resultados(0)
                        Resultados(3) = Resultados(0)
                    Else
                        If Resultados(0) / 2 <= SMD5 Then
                            Resultados(1) = Resultados(0) / 2
                            Resultados(2) = Resultados(0) / 2
                            Resultados(3) = Resultados(0) / 2
                        Else
                            Resultados(1) = SMD5
                            Resultados(2) = Resultados(0) - (SMD5)
                            Resultados(3) = SMD5
                        End If
                    End If

                    ' Keeps the exempt used so far within SMD5. With AcumEx 800 and element 3 at
                    ' 300, the sum of 1100 exceeds 1000, so element 1 becomes 200 and element 3
                    ' becomes 1000. Otherwise element 3 returns AcumEx plus this exempt part.
                    If ((AcumEx + Resultados(3)) > (SMD5)) Then
                        Resultados(1) = ((SMD5) - AcumEx)
                        If Resultados(1) < 0 Then Resultados(1) = 0
                        Resultados(3) = (SMD5)
                    Else
                        Resultados(3) = (AcumEx + Resultados(3))
                    End If

                End If

                Return Resultados
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime at the daily wage over 7, times 2 per hour; for example, SueldoDiario
    ''' 350 and 3 hours give 50 × 2 × 3 = 300. It splits the amount like the doubles helper: all
    ''' exempt at or below the minimum wage, otherwise half exempt up to SMD5. Its SMD5 is always 5
    ''' days of the base whatever the period category, no AcumEx cap is applied, and zero hours
    ''' return five zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean) As Double()

        Try

            Dim Resultados(0 To 4) As Double
            Dim SMD5 As Double

            With mTRABAJADOR
                If Horas > 0 Then

                    SMD5 = IIf(ExentoUMA = True,
                                  gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0

                    Resultados(0) = ((.SueldoDiario / 7) * 2) * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Resultados(1) = Resultados(0)
                        Resultados(3) = Resultados(0)
                    Else
                        If Resultados(0) / 2 <= SMD5 Then
                            Resultados(1) = Resultados(0) / 2
                            Resultados(2) = Resultados(0) / 2
                            Resultados(3) = Resultados(0) / 2
                        Else
                            Resultados(1) = SMD5
                            Resultados(2) = Resultados(0) - (SMD5)
                            Resultados(3) = SMD5
                        End If
                    End If
                End If

                Return Resultados
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


End Class
