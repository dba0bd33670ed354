' Computes payroll concept amounts for one worker and period from the worker's daily salary, the
' parameters in gPARAMS02 and values captured in a concept collection keyed by code. Each p_
' function reads Capturado and Cap1..Cap3 and writes Total, Exento and Gravado back into that
' collection, so a captured value takes the place of the computed one. Several functions also add
' their total into the running PGR1 concept, and some read totals other concepts must already hold
' (DVIG, DPXP), which makes call order matter. p_10_HORAS_EXTRAS_ sums overtime records and passes
' them to private SUB_ helpers that return arrays of amount, exempt and taxed parts. Exceptions
' are caught and shown in a MessageBox, leaving any updates already written.
Imports ESPIRIT.DB
Imports ESPIRIT.DB.CAT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept 01 from days and daily salary, with three sources checked in order: 01's own
    ''' capture, a captured DVIG, then DVIG's total with a possible vigencia-based amount. For
    ''' example, a daily salary of 300 and 7 days gives a total of 2100.
    ''' </summary>
    Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal modo As String)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured 01: Cap1 holds days, and it also overwrites DVIG's total so later
                    ' concepts that read DVIG see the same day count.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' With no days captured, Cap2 is taken as a ready amount and is not
                        ' multiplied by the salary.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    ' A captured DVIG wins over the default path, and its days are copied into
                    ' 01.Cap1 so the concept shows the day count used.
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        ' Nothing captured: the days come from whatever DVIG's total already
                        ' holds, so DVIG must be filled before this function runs.
                        .Item("01").Cap1 = .Item("DVIG").Total

                        Call mTRABAJADOR.LoadKardexBasico()
                        ' VB's And evaluates both sides, so the salary-vigencia validation runs
                        ' even when modo is not "N". Only when both sides hold is the amount taken
                        ' from the vigencia calculation.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) And modo = "N" Then


                            ' This call is expected to set vig_sueldo_diario, which the next line
                            ' uses as the full amount for the period, not as a daily rate.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())

                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                        Else
                            ' Default: daily salary times the days copied from DVIG.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If


                    End If
                    ' No exemption is applied to 01, so Gravado always equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Captured 01C uses Cap1 directly as the amount. Otherwise the amount is the daily minimum
    ''' wage parameter times DVIG's days. For example, a parameter of 250 and 7 days gives 1750.
    ''' DVIG must already hold its value.
    ''' </summary>
    Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal modo As String)
        Try
            With mCONCEPTOS
                If .Item("01C").Capturado Then

                    .Item("01C").Total = .Item("01C").Cap1

                Else


                    .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total


                End If
                .Item("01C").Exento = 0
                .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 02P from DPXP days times the daily salary, unless an amount is captured.
    ''' Its last three parameters are not read here.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                ' When captured, only a nonzero Cap1 counts, as an amount. A captured zero forces
                ' the total to 0.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 records the DPXP days that were used, so the captured and computed
                    ' paths both leave a value in Cap1.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 on concept 03 as its total. If all three are
    ''' zero, Total keeps whatever it held before this call.
    ''' </summary>
    Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' The total is added to PGR1 rather than assigned, so each call adds to that
                ' running sum again.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs the same Cap1/Cap2/Cap3 cascade on concept 03 as p_03_BONIFICACION_ANUAL_, including
    ''' the addition into PGR1.
    ''' </summary>
    Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 04 is priced as the captured quantity in Cap1 times gPARAMS02.CuartosExtras. For
    ''' example, 3 times a parameter of 50 gives 150.
    ''' </summary>
    Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without a capture, or with Cap1 at zero, Total is not reset and its existing
                ' value still goes into PGR1.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If

                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 04A has no formula: a captured Cap1 becomes the amount, and otherwise the existing
    ''' Total is kept and added into PGR1.
    ''' </summary>
    Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1

                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays pending days (concept 05) as DPEND days times the daily salary. The days are either
    ''' captured or derived from a hire or rehire movement that fell in the previous period.
    ''' </summary>
    Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured DPEND with zero days leaves both DPEND and 05 as they were.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Derived only when nothing was paid in the previous period and the last
                    ' movement is "A" or "R". The movement date must also fall inside that
                    ' previous period's range, with both ends included.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' to the current period's start. A movement six days before the start
                            ' gives 6: the movement day through the day before the period begins.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' The 05 total is added to PGR1 even when neither path set it, so any earlier
                ' value is carried in.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Splits overtime into double hours (10), triple hours (11), festive (17) and rest days (18),
    ''' each with exempt and taxed parts. The EX concepts collect the exempt amounts and taxed parts
    ''' go into PGR1. Nothing is done when the overtime collection is Nothing.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Dim ConceptosHrs As CLS_TIEMPoEXTRA
        Dim ConceptosHrsFiltrado As CLS_TIEMPoEXTRA
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim nHET, nEXEN As Double
        Dim Doble(), Triple(), Working(), Festivo() As Double
        Dim nTotHrs, [nExt], nFes, nDes As Double
        Dim nExentos As Double
        If mCONCEPTOSHrs IsNot Nothing Then
            Try


                '   Filtrar por numero de semana
                conceptos = mCONCEPTOS

                'correccion para prevenir valores residuales
                conceptos.Item("10").Cap1 = 0
                ' These resets make each run start from zero for the concepts it accumulates into
                ' with +=, so calling it again does not double amounts.
                conceptos.Item("10").Total = 0
                conceptos.Item("10").Exento = 0


                conceptos.Item("EX10").Total = 0
                conceptos.Item("EX17").Total = 0
                conceptos.Item("EX18").Total = 0
                conceptos.Item("17").Total = 0
                conceptos.Item("17").Exento = 0
                conceptos.Item("18").Total = 0
                conceptos.Item("18").Exento = 0

                ' A triple-hours count in 11.Cap1 is kept only when captured. The later nonzero
                ' checks on 11.Cap1 therefore react only to a captured count.
                If Not conceptos.Item("11").Capturado Then conceptos.Item("11").Cap1 = 0
                conceptos.Item("11").Total = 0
                conceptos.Item("BIMS").Total = 0

                ' Sums every overtime record into one object. The last record's ClavePeriodo and
                ' Semana are kept, and Total is borrowed as a counter.
                ConceptosHrsFiltrado = New CLS_TIEMPoEXTRA
                Dim nRegistros As Integer = 0
                For Each ConceptosHrs In mCONCEPTOSHrs
                    With ConceptosHrsFiltrado
                        .DescansoActuales += ConceptosHrs.DescansoActuales
                        .DescansoAnteriores += ConceptosHrs.DescansoAnteriores
                        .DescansoTotal += ConceptosHrs.DescansoTotal
                        .FestivoActual += ConceptosHrs.FestivoActual
                        .FestivoAnteriores += ConceptosHrs.FestivoAnteriores
                        .FestivoTotal += ConceptosHrs.FestivoTotal
                        .HorasExtraActuales += ConceptosHrs.HorasExtraActuales
                        .HorasExtraAnteriores += ConceptosHrs.HorasExtraAnteriores
                        .HorasExtraTotales += ConceptosHrs.HorasExtraTotales
                        .ClavePeriodo = ConceptosHrs.ClavePeriodo
                        ' Counts week changes between consecutive records; the first record never
                        ' counts. For example, weeks 10, 10, 11 give 1, and a single week gives 0.
                        .Total += IIf(nRegistros > 0 AndAlso .Semana <> ConceptosHrs.Semana, 1, 0)
                        .Semana = ConceptosHrs.Semana
                        nRegistros += 1
                    End With
                Next ConceptosHrs

                nExentos = 0
                Dim HrsTotales As Integer = 18
                ' If the records span more than one week, the exemption cap used by the helpers is
                ' doubled (2); otherwise it is 1.
                nExentos = IIf(ConceptosHrsFiltrado.Total > 0, 2, 1)

                ' Total was only a counter, so it is cleared before the aggregate is used further.
                ConceptosHrsFiltrado.Total = 0

                ' The normal path uses the current-period fields (…Actuales, FestivoActual). The
                ' other branch uses the previous-period fields.
                If Not ConceptosHrsFiltrado.IsSemanaTrunca Then 'PERIODO NORMAL
                    ' Up to 18 hours are paid as doubles and the excess as triples. For example,
                    ' 22 hours gives 18 doubles and 4 triples, unless 11.Cap1 holds a captured
                    ' count, which replaces the 4.
                    If ConceptosHrsFiltrado.HorasExtraActuales > HrsTotales Then 'Hrs Exedentes del Periodo Actual

                        'HÓRAS EXTRAS DOBLES
                        nHET = HrsTotales
                        Doble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nHET, 0, nExentos, conceptos.Item("10").Exento_UMA)
                        conceptos.Item("10").Cap1 += nHET
                        conceptos.Item("10").Total += Doble(0)
                        conceptos.Item("EX10").Total += Doble(1) 'si no les dices que es un Double y piensan que es un objet
                        conceptos.Item("PGR1").Total += Doble(2)
                        conceptos.Item("10").Exento += Doble(1)
                        conceptos.Item("10").Gravado = conceptos.Item("10").Total - conceptos.Item("10").Exento

                        'HÓRAS EXTRAS TRIPLES
                        nHET = ConceptosHrsFiltrado.HorasExtraActuales - HrsTotales
                        If conceptos.Item("11").Cap1 <> 0 Then
                            nHET = conceptos.Item("11").Cap1
                        End If
                        Triple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nHET)
                        conceptos.Item("11").Cap1 = nHET
                        conceptos.Item("11").Total += Triple(0)
                        conceptos.Item("PGR1").Total += Triple(2)
                        conceptos.Item("11").Exento = 0
                        conceptos.Item("11").Gravado = conceptos.Item("11").Total - conceptos.Item("11").Exento

                    Else 'Hrs Extras Menos tiempo extra que no de doble o triple
                        ' At 18 hours or fewer, every hour is paid as double. Triples are added
                        ' only from a captured 11.Cap1.
                        nHET = ConceptosHrsFiltrado.HorasExtraActuales
                        Doble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nHET, 0, nExentos, conceptos.Item("10").Exento_UMA)
                        conceptos.Item("10").Cap1 += nHET
                        conceptos.Item("10").Total += Doble(0)
                        conceptos.Item("EX10").Total += Doble(1)
                        conceptos.Item("PGR1").Total += Doble(2)
                        conceptos.Item("10").Exento += Doble(1)
                        conceptos.Item("10").Gravado = conceptos.Item("10").Total - conceptos.Item("10").Exento

                        If conceptos.Item("11").Cap1 <> 0 Then
                            nHET = conceptos.Item("11").Cap1
                            Triple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nHET)
                            conceptos.Item("11").Cap1 = nHET
                            conceptos.Item("11").Total += Triple(0)
                            conceptos.Item("PGR1").Total += Triple(2)
                            conceptos.Item("11").Exento = 0
                            conceptos.Item("11").Gravado = conceptos.Item("11").Total - conceptos.Item("11").Exento
                        End If
                    End If

                    'FESTIVO
                    If conceptos.Item("17").Cap2 <> 0 Then 'Captura valor total en Monto
                        nFes = ConceptosHrsFiltrado.FestivoActual
                        ' Doble(1), the exempt part already granted to doubles, is passed on as
                        ' MontoAnterior so festive exemption can account for it.
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nFes, Doble(1), nExentos, conceptos.Item("17").Exento_UMA)
                        ' With a captured amount in Cap2, the total is that amount. The exempt and
                        ' taxed figures still come from the festive hours calculation above.
                        conceptos.Item("17").Total = conceptos.Item("17").Cap2
                        conceptos.Item("EX17").Total += Festivo(1)
                        conceptos.Item("PGR1").Total += Festivo(2)
                        conceptos.Item("17").Exento += Festivo(1)
                        conceptos.Item("17").Gravado = conceptos.Item("17").Total - conceptos.Item("17").Exento
                    Else 'Captura valor en horas
                        nFes = ConceptosHrsFiltrado.FestivoActual
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nFes, Doble(1), nExentos, conceptos.Item("17").Exento_UMA)
                        conceptos.Item("17").Cap1 += nFes
                        conceptos.Item("17").Total += Festivo(0)
                        conceptos.Item("EX17").Total += Festivo(1)
                        conceptos.Item("PGR1").Total += Festivo(2)
                        conceptos.Item("17").Exento += Festivo(1)
                        conceptos.Item("17").Gravado = conceptos.Item("17").Total - conceptos.Item("17").Exento
                    End If

                    'DESCANSO
                    nDes = ConceptosHrsFiltrado.DescansoActuales
                    ' Passing the exempt amounts of doubles and festive lets SUB_DESCANSO_
                    ' subtract them from its own cap. Rest-day exemption thus only uses what room
                    ' remains.
                    Working = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nDes, Doble(1) + Festivo(1), nExentos, conceptos.Item("18").Exento_UMA)
                    conceptos.Item("18").Cap1 += nDes
                    conceptos.Item("18").Total += Working(0)
                    conceptos.Item("EX18").Total += Working(1)
                    conceptos.Item("PGR1").Total += Working(2)
                    conceptos.Item("18").Exento += Working(1)
                    conceptos.Item("18").Gravado = conceptos.Item("18").Total - conceptos.Item("18").Exento
                Else 'LIQUIDACIONES TRONCALES
                    ' On this path the double helper is called twice. The first call's exempt part
                    ' is passed as MontoAnterior to the second, and only the second call's result
                    ' is posted to concepts 10, EX10 and PGR1.
                    If ConceptosHrsFiltrado.HorasExtraAnteriores > HrsTotales Then 'Hrs Exedentes del Periodo Anterior
                        'HÓRAS EXTRAS DOBLES
                        nHET = HrsTotales

                        Dim dblExtra As Double()
                        dblExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nHET, 0, nExentos, conceptos.Item("10").Exento_UMA)

                        Dim nExc As Double = dblExtra(0)
                        [nExt] = dblExtra(1)
                        Dim nTra As Double = dblExtra(2)

                        Doble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nHET, [nExt], nExentos, conceptos.Item("10").Exento_UMA)
                        conceptos.Item("10").Cap1 += nHET
                        conceptos.Item("10").Total += Doble(0)
                        conceptos.Item("EX10").Total += Doble(1)
                        conceptos.Item("PGR1").Total += Doble(2)


                        'HÓRAS EXTRAS TRIPLES
                        nHET = ConceptosHrsFiltrado.HorasExtraAnteriores - HrsTotales
                        ' The triple amounts computed here are kept only in local variables.
                        Triple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nHET)
                        nExc = Triple(0)
                        [nExt] = Triple(1)
                        nTra = Triple(2)
                    Else 'Hrs Extras Anterioes menos tiempo extra que no de doble o triple
                        nHET = ConceptosHrsFiltrado.HorasExtraAnteriores

                        Dim dblExtra As Double()
                        ' Same two-call sequence as the branch above, applied to all
                        ' previous-period hours.
                        dblExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nHET, 0, nExentos, conceptos.Item("10").Exento_UMA)

                        Dim nExc As Double = dblExtra(0)
                        [nExt] = dblExtra(1)
                        Dim nTra As Double = dblExtra(2)

                        Doble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nHET, [nExt], nExentos, conceptos.Item("10").Exento_UMA)
                        conceptos.Item("10").Cap1 += nHET
                        conceptos.Item("10").Total += Doble(0)
                        conceptos.Item("EX10").Total += Doble(1)
                        conceptos.Item("PGR1").Total += Doble(2)
                    End If
                    'FESTIVO
                    If conceptos.Item("17").Cap2 <> 0 Then 'Captura valor total en Monto
                        conceptos.Item("17").Total = conceptos.Item("17").Cap2
                    Else 'Captura valor en horas
                        nFes = ConceptosHrsFiltrado.FestivoAnteriores
                        ' The first festive call's element 0 becomes MontoAnterior for the second
                        ' call, whose result is what gets posted.
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nFes, Doble(1), nExentos, conceptos.Item("17").Exento_UMA)
                        nEXEN = Festivo(0)
                        nTotHrs = Festivo(1)
                        [nExt] = Festivo(2)
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nFes, nEXEN, nExentos, conceptos.Item("17").Exento_UMA)
                        conceptos.Item("17").Cap1 += nFes
                        conceptos.Item("17").Total += Festivo(0)
                        conceptos.Item("EX17").Total += Festivo(1)
                        conceptos.Item("PGR1").Total += Festivo(2)
                    End If

                    'DESCANSO
                    nDes = ConceptosHrsFiltrado.DescansoAnteriores
                    ' The rest-day amount follows the same two-call pattern. It starts from the
                    ' exempt amounts of doubles and festive, then reruns with the first result's
                    ' element 0.
                    Working = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nDes, Doble(1) + Festivo(1), nExentos, conceptos.Item("18").Exento_UMA)
                    nEXEN = Working(0)
                    nTotHrs = Working(1)
                    [nExt] = Working(2)
                    Working = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nDes, nEXEN, nExentos, conceptos.Item("18").Exento_UMA)
                    conceptos.Item("18").Cap1 += nDes
                    conceptos.Item("18").Total += Working(0)
                    conceptos.Item("EX18").Total += Working(1)
                    conceptos.Item("PGR1").Total += Working(2)
                End If

                ' The EX concepts were cleared at the start, so only this run's exempt amounts are
                ' added. EXEN itself is not cleared and keeps any earlier value.
                conceptos.Item("EXEN").Total += conceptos.Item("EX10").Total
                conceptos.Item("EXEN").Total += conceptos.Item("EX17").Total
                conceptos.Item("EXEN").Total += conceptos.Item("EX18").Total
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns a four-element array in which element 0 is the triple-hour amount and element 2, the
    ''' taxed part, equals it. Element 1, the exempt part, stays 0. Zero or negative hours give all
    ''' zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim HETriple(3) As Double
                If Horas > 0 Then
                    ' The hourly rate is the daily salary over 8, tripled. For example, a salary
                    ' of 400 gives 50 per hour, so 4 hours give 600.
                    HETriple(0) = (.SueldoDiario / 8) * 3 * Horas
                    HETriple(2) = HETriple(0)
                    HETriple(2) = HETriple(0)
                End If
                Return HETriple
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns a four-element array holding amount, exempt part and taxed part of double hours. The
    ''' exempt part is limited by a cap built from either the UMA or the minimum-wage parameter, as
    ''' ExentoUMA selects.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim HEDoble(3) As Double
                Dim MontoMaximoExento As Double

                If Horas > 0 Then
                    'SE CALCULA CON FRACCIEONS_IMSS
                    MontoMaximoExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos ''pormaximo de las 5 fracciones del IMSS
                    ' The hourly rate is the daily salary over 8, doubled. For example, a salary
                    ' of 400 and 18 hours gives 1800.
                    HEDoble(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' A daily salary at or below the minimum-wage parameter makes the whole amount
                    ' exempt, with no cap and nothing taxed.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        HEDoble(1) = HEDoble(0)
                    ElseIf HEDoble(0) / 2 <= MontoMaximoExento Then
                        HEDoble(1) = HEDoble(0) / 2
                        HEDoble(2) = HEDoble(0) / 2
                    Else
                        HEDoble(1) = MontoMaximoExento
                        HEDoble(2) = HEDoble(0) - MontoMaximoExento

                    End If
                End If
                Return HEDoble
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Prices rest days worked at twice the full daily salary per day and splits the result into
    ''' exempt and taxed parts like the double-hours helper. The cap here is reduced by the
    ''' exemption already used.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                    ByVal nExentos As Double,
                                    ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim Trabajadas(3) As Double
                Dim MontoMaximoExento As Double
                If Dias > 0 Then
                    'SE CALCULA CON FRACCIEONS_IMSS
                    MontoMaximoExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos - MontoAnterior ''pormaximo de las 5 fracciones del IMSS
                    If MontoMaximoExento < 0 Then MontoMaximoExento = 0
                    ' The rate is per day, not per hour. For example, a salary of 400 and 1 day
                    ' gives 800.
                    Trabajadas(0) = (.SueldoDiario) * 2 * Dias

                    ' The same three-way split as in the double-hours helper. For example, 800
                    ' with 300 of room left gives 300 exempt and 500 taxed, and a room of 0 makes
                    ' all 800 taxed unless the salary is at or below the minimum.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Trabajadas(1) = Trabajadas(0)
                    ElseIf Trabajadas(0) / 2 <= MontoMaximoExento Then
                        Trabajadas(1) = Trabajadas(0) / 2
                        Trabajadas(2) = Trabajadas(0) / 2
                    Else
                        Trabajadas(1) = MontoMaximoExento
                        Trabajadas(2) = Trabajadas(0) - MontoMaximoExento
                    End If
                End If
                Return Trabajadas
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try


    End Function


End Class
