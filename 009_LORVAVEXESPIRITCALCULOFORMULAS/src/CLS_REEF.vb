' Computes the amounts of individual payroll concepts for one worker in one period by reading and
' writing entries of a shared concept collection keyed by string codes. Each public function looks
' at one concept's Capturado flag and its Cap1 to Cap3 inputs, sets that concept's Total, and
' usually sets Exento to 0 and Gravado to the full Total. Several functions also add into running
' totals held in the same collection (DVIG, PGR1, EXEN), so the call order matters. For example,
' p_02_SeptimoDia reads the DVIG value that p_01_Sueldo may have set, and then adds to it. Errors
' are shown in a message box instead of being raised, and the functions return Nothing, so callers
' must read results from the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_REEF
    Implements I_FORMULARIO
    ''' <summary>
    ''' With a captured concept "01", Cap1 is taken as days and Cap2 as a flat amount, checked in
    ''' that order. Otherwise the days come from DVIG. Example: SueldoDiario 300 and Cap1 7 give a
    ''' Total of 2100, and DVIG is set to 7.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                modo As String) As Object
        Try
            With mTRABAJADOR
                 With mCONCEPTOS
                    ' Inside the nested With, a leading dot refers to mCONCEPTOS rather than
                    ' mTRABAJADOR. That is why the worker is named explicitly wherever it is used.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then 'DIAS PAGADOS
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' A captured DVIG overrides the days, and the salary is days times
                        ' SueldoDiario, with no check of salary changes within the period.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap1 is filled from DVIG before the branch, so the fallback product
                            ' on the Else path uses those days.
                            .Item("01").Cap1 = .Item("DVIG").Total 'DIAS PAGADOS
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And does not short-circuit, so the validation call runs even
                            ' when modo is not "N". The vigencia path is only taken for modo "N".
                            ' On that path the Total is the worker's vig_sueldo_diario as computed
                            ' by the preceding call, not a days-times-rate product.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If

                        End If
                    End If
                    ' Exento is always zero here, so Gravado equals the whole Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            ' On any error the concept keeps whatever values were already written before the
            ' failing line.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For a captured concept, Cap1 is days, and only this branch adds days to DVIG. Cap2 and Cap3
    ''' are flat amounts. When the concept is not captured, the days are derived from the DVIG value
    ''' that p_01_Sueldo leaves behind, so this must run after it.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then 'DIAS DE SEPTIMO
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total + .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' DVIG is read before it is increased below. Running this function twice would
                    ' therefore add the derived days to DVIG twice.
                    Dim SeptimoDia As Object = mCONCEPTOS.Item("DVIG").Total 'DEBO COBRAR SEPTIMO EN BASE DE LOS DIAS TRABJADOS
                    ' Example: a DVIG of 6 gives 6 × 0.16666666666666674 ≈ 1.0000000000000004 days
                    ' in Cap1. Total is then about one SueldoDiario, and DVIG becomes about 7.
                    .Cap1 = SeptimoDia * 0.16666666666666674
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total + .Cap1
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is captured, Cap1 is used as an amount, not as days. When it is not, the
    ''' DPXP total is taken as days and multiplied by SueldoDiario, and those days are copied into
    ''' Cap1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the Total. When all three are zero, the
    ''' Total is left as it was and still gets added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' PGR1 is a running sum shared by concepts 03 through 12 and the overtime code. It
                ' only grows here, so it must start at the intended value before the first
                ' function in the run.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The Total is only recomputed when the concept is captured. Otherwise the existing Total is
    ''' added to PGR1 unchanged.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    ' Example: Cap1 3, a CuartosExtras parameter of 50 and Cap2 20 give 3 × 50 +
                    ' 20 = 170.
                    .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras) + .Item("04").Cap2
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DPEND is cleared first, so a run where neither branch applies leaves DPEND at 0. Concept 05
    ''' is left untouched in that case.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1 'DIAS PENDIENTES CAPTURADOS
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts calendar days here. For example, a
                        ' movement on the 10th and a period starting on the 15th give 5 pending
                        ' days, and Total is 5 × SueldoDiario.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This uses the same first non-zero rule as p_03_Comisiones: Cap1, then Cap2, then Cap3. An
    ''' all-zero input keeps the previous Total.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is used as an amount only when the concept is captured. Otherwise the existing Total
    ''' flows into PGR1 as is.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same captured-amount rule as concept 07, with the result added to PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Nothing is computed when the overtime collection is Nothing. The records are merged per
    ''' week, and each full week is split into hours paid at double and at triple rate, plus
    ''' rest-day and holiday amounts. Exempt parts are collected in EX10, EX17 and EX18, and finally
    ''' in EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    ' Only these three totals are reset. The other accumulators touched below,
                    ' including every Cap1, add onto whatever they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    'AGRUPO TIEMPO_EXTRA POR SEMANA
                    Dim nSemana As Integer
                    Dim dato As CLS_TIEMPoEXTRA
                    Dim semana As CLS_TIEMPoEXTRA
                    Dim semanas As New CLS_TIEMPoEXTRA_COLLECTION
                    ' Each record is compared only with the previous record's week, and nSemana
                    ' starts at 0. Merging therefore relies on the input being ordered by Semana.
                    For Each dato In mCONCEPTOSHrs
                        ' When the week changes, a new accumulator is created keyed by the week
                        ' number as text. Otherwise the accumulator already stored for that week
                        ' is fetched and added to.
                        If dato.Semana <> nSemana Then
                            semana = New CLS_TIEMPoEXTRA
                            semana.ClaveConcepto = dato.Semana.ToString
                        Else
                            semana = semanas.Item(dato.Semana.ToString)
                        End If
                        semana.DescansoActuales += dato.DescansoActuales
                        semana.DescansoAnteriores += dato.DescansoAnteriores
                        semana.DescansoTotal += dato.DescansoTotal
                        semana.FestivoActual += dato.FestivoActual
                        semana.FestivoAnteriores += dato.FestivoAnteriores
                        semana.FestivoTotal += dato.FestivoTotal
                        semana.HorasExtraActuales += dato.HorasExtraActuales
                        semana.HorasExtraAnteriores += dato.HorasExtraAnteriores
                        semana.HorasExtraTotales += dato.HorasExtraTotales
                        ' A week counts as truncated if any of its records is truncated.
                        semana.IsSemanaTrunca = semana.IsSemanaTrunca Or dato.IsSemanaTrunca
                        semana.ClavePeriodo = dato.ClavePeriodo
                        semana.Semana = dato.Semana
                        If Not semanas.Contains(semana) Then semanas.Add(semana)
                        nSemana = dato.Semana
                    Next
                    ' The second loop reuses dato, but now it iterates the per-week accumulators
                    ' rather than the raw records.
                    For Each dato In semanas
                        Dim nExentos As Double = 1
                        ' The first 9 hours of a week are doubles and the rest are triples.
                        ' Example: 12 hours give 9 doubles and 3 triples, and 7 hours give 7
                        ' doubles and 0 triples.
                        dato.HorasExtraDobles += IIf(dato.HorasExtraActuales >= 9, 9, dato.HorasExtraActuales)
                        dato.HorasExtraTriples += IIf(dato.HorasExtraActuales >= 9, dato.HorasExtraActuales - 9, 0)
                        ' Truncated weeks get no overtime, holiday or rest-day payment at all.
                        ' Their hours only stay on the week accumulator.
                        If Not dato.IsSemanaTrunca Then
                            Dim TIEMPoEXTRA() As Double
                            Dim TIEMPoEXTRA2() As Double
                            Dim TIEMPoEXTRA3() As Double
                            ' In the returned array, index 0 is the full amount, 1 is the exempt
                            ' part and 2 is the non-exempt part that goes into PGR1. nExentos is
                            ' fixed at 1 per week here.
                            TIEMPoEXTRA = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, dato.HorasExtraDobles, 0, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += dato.HorasExtraDobles
                            .Item("10").Total += TIEMPoEXTRA(0)
                            .Item("EX10").Total += TIEMPoEXTRA(1)
                            .Item("PGR1").Total += TIEMPoEXTRA(2)
                            .Item("10").Exento += TIEMPoEXTRA(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            ' The triple-hours helper returns no exempt part, so concept 11 is
                            ' fully gravado.
                            TIEMPoEXTRA2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, dato.HorasExtraTriples)
                            .Item("11").Cap1 += dato.HorasExtraTriples
                            .Item("11").Total += TIEMPoEXTRA2(0)
                            .Item("PGR1").Total += TIEMPoEXTRA2(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            ' For holidays the helper recalculates nExentos from the number of
                            ' days, so the 1 passed here is replaced inside it.
                            TIEMPoEXTRA3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, dato.FestivoActual, 0, nExentos, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += dato.FestivoActual
                            .Item("17").Total += TIEMPoEXTRA3(0)
                            .Item("EX17").Total += TIEMPoEXTRA3(1)
                            .Item("PGR1").Total += TIEMPoEXTRA3(2)
                            .Item("17").Exento += TIEMPoEXTRA3(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            ' Rest days keep nExentos at 1, so the cap is five base units per week
                            ' whatever the number of days.
                            TIEMPoEXTRA3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, dato.DescansoActuales, 0, nExentos, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += dato.DescansoActuales
                            .Item("18").Total += TIEMPoEXTRA3(0)
                            .Item("EX18").Total += TIEMPoEXTRA3(1)
                            .Item("PGR1").Total += TIEMPoEXTRA3(2)
                            .Item("18").Exento += TIEMPoEXTRA3(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    Next
                    ' The exempt amounts are added to EXEN only once, after all weeks are
                    ' processed.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' The amount is three hourly rates per hour, with the hourly rate taken as SueldoDiario / 8.
    ''' Example: SueldoDiario 400 and 3 hours give 150 × 3 = 450, all placed in index 2. If an
    ''' exception occurs, it returns Nothing, and the caller's indexing then fails inside the
    ''' caller's handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim iRet(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    iRet(0) = (.SueldoDiario / 8 * 3) * Horas
                    iRet(2) = iRet(0)
                    iRet(2) = iRet(0)
                End If
            End With
            Return iRet
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays two hourly rates per hour and splits the result into exempt and non-exempt parts.
    ''' Example: SueldoDiario 400 and 4 hours give 400. With a base of 100, the cap is 500, so half
    ''' (200) is exempt and 200 is non-exempt. With 12 hours the amount is 1200, half is 600, which
    ''' exceeds 500, so 500 is exempt and 700 is non-exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Dim Tope As Double
        Dim iRet(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' ExentoUMA chooses which daily parameter is the base. The cap is five times
                    ' that base per exempt unit.
                    Tope = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    iRet(0) = (.SueldoDiario / 8 * 2) * Horas
                    ' At or below the SalarioMinimoDf parameter the whole amount is exempt and
                    ' index 2 stays 0, so nothing is added to PGR1.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        iRet(1) = iRet(0)
                    ElseIf iRet(0) / 2 <= Tope Then
                        iRet(1) = iRet(0) / 2
                        iRet(2) = iRet(0) / 2
                    Else
                        iRet(1) = Tope
                        iRet(2) = iRet(0) - Tope
                    End If
                End If
            End With
            Return iRet
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the double-hours split, but per day at twice SueldoDiario. Example: SueldoDiario
    ''' 400 and 1 day give 800, and half of that is compared against the cap.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Tope As Double
        Dim iRet(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Tope = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    iRet(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        iRet(1) = iRet(0)
                    ElseIf iRet(0) / 2 <= Tope Then
                        iRet(1) = iRet(0) / 2
                        iRet(2) = iRet(0) / 2
                    Else
                        iRet(1) = Tope
                        iRet(2) = iRet(0) - Tope
                    End If
                End If
            End With
            Return iRet
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the rest-day split, except that the cap grows with the number of days, rounded
    ''' up. Example: 1.5 days give nExentos 2, so the cap is base × 10.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Tope As Double
        Dim iRet(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim BaseExenta As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Any fractional part counts as a whole extra day. Whole values stay as they
                    ' are, so 2 days give 2.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Tope = BaseExenta * 5 * nExentos
                    iRet(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        iRet(1) = iRet(0)
                    ElseIf iRet(0) / 2 <= Tope Then
                        iRet(1) = iRet(0) / 2
                        iRet(2) = iRet(0) / 2
                    Else
                        iRet(1) = Tope
                        iRet(2) = iRet(0) - Tope
                    End If
                End If
            End With
            Return iRet
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is days, turned into an amount by overwriting the Total. Cap2 is then added on top.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Example: Cap1 2, SueldoDiario 300 and Cap2 100 give 700. When Cap1 is 0, Cap2 is
                ' added to whatever Total the concept already held.
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                .Item("12").Total = .Item("12").Total + .Item("12").Cap2
                ' The resulting Total is added to PGR1 like the other concepts here, and Exento is
                ' 0 so the whole amount is gravado.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

End Class
