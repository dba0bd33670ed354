' Calculates payroll concept amounts for one worker and period, writing Total, Exento and Gravado
' back into the shared concept collection rather than returning a value. Most day-based concepts
' follow one pattern. A captured Cap1 day count is paid at SueldoDiario and copied into a
' companion day-counter concept, and Cap2 or Cap3 are taken as fixed amounts. An uncaptured
' concept reads its days from that counter, so the counters must be filled before these methods
' run. The overtime method sums time entries per week, splits hours into double and triple, and
' prices each week through private helpers that separate exempt and taxable parts against caps
' from the global gPARAMS02. Errors are shown in a message box instead of being raised.
Imports CAPA_DATOS.CLS_CATALOGOS
Imports CAPA_DATOS.CLS_FORMULAS
Imports System.Numerics
Imports System.Net.Security
Imports DT5_OFFICE.CLS_LIBROS2
Imports System.Data.SqlClient
Imports MINETRA_DATOS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes salary concept "01" in place. Captured days in Cap1 are multiplied by SueldoDiario
    ''' and copied into "DVIG", and a captured Cap2 is taken as the amount. Uncaptured, the days
    ''' come from "DVIG", and in mode "N" a salary-validity movement can replace the total. Example:
    ''' Cap1 = 7 and SueldoDiario = 400 give Total 2800.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, modo As String) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado() Then
                        If .Item("01").Cap1 <> Nothing Then
                            ' Writing the captured days back to DVIG keeps the day counter in step
                            ' with the override, so later reads of DVIG see the captured figure.
                            .Item("DVIG").Total() = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> Nothing Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = Nothing
                        End If
                    Else
                        ' When DVIG itself was captured, its total is the day count and the kardex
                        ' path below is skipped.
                        If .Item("DVIG").Capturado() = True Then
                            .Item("01").Cap1() = .Item("DVIG").Total
                            .Item("01").Total() = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1() = .Item("DVIG").Total
                            ' The basic kardex is loaded on the worker object before the validity
                            ' check and the vigency computation that follow, which work on the
                            ' same object.
                            mTRABAJADOR.LoadKardexBasico()
                            ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                            ' runs even when modo is not "N". The vigency branch is taken only in
                            ' mode "N" with a true result.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                                ' Here the total is vig_sueldo_diario as left by the previous
                                ' call, not days times daily salary, although Cap1 still holds the
                                ' DVIG days.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If

                    End If

                    ' Exento is cleared, so Gravado ends up equal to Total and the whole salary
                    ' counts as taxable.
                    .Item("01").Exento = Nothing
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With

        Catch ex As System.Exception
            ' The error is reported and swallowed, so the concept keeps whatever fields were set
            ' before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay is set only when captured, taking the first of Cap1, Cap2 and Cap3 that is
    ''' not Nothing as a plain amount. Uncaptured, the existing Total is kept and only Exento and
    ''' Gravado are refreshed.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("02")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                End If

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' For paternity leave "02P", a captured Cap1 is the amount itself, unlike the day-based
    ''' concepts. Uncaptured, the days come from "DPXP" and are paid at SueldoDiario; for example, 5
    ''' days at 400 give 2000.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'BLOQUE DE CAPTURA REQUERIDO PARA EL CONCEPTO DE PERMISO PATERNIDAD.
        Try
            With mCONCEPTOS.Item("02P")

                If .Capturado() = True Then
                    If .Cap1 <> Nothing Then
                        .Total = .Cap1
                    Else
                        .Total = Nothing
                    End If
                Else
                    ' Cap1 mirrors the DPXP days, so the concept shows the day count behind its
                    ' total.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = Nothing
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Pending days "03": captured Cap1 days are paid at SueldoDiario and copied into "DPEND", and
    ''' Cap2 or Cap3 are amounts. Uncaptured, DPEND is recomputed only for an "A" or "R" movement
    ''' dated inside the previous period when PercPeriodoAnt is Nothing. Otherwise the existing
    ''' DPEND count is used.
    ''' </summary>
    Public Function p_03_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("03")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DPEND").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    ' Both sides are evaluated because And does not short-circuit, and
                    ' PercPeriodoAnt must equal Nothing (zero for a number) for the recomputation.
                    If mTRABAJADOR.PercPeriodoAnt = Nothing And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Both bounds are inclusive, so a movement on the first or last day of the
                        ' previous period qualifies.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts the days from the movement to the start of the current
                            ' period. A movement six days before FechaInicial gives 6, which at
                            ' SueldoDiario 400 pays 2400.
                            mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A zero or negative difference is cleared, so a movement on or after
                            ' the period start pays no pending days.
                            If mCONCEPTOS.Item("DPEND").Total > Nothing Then
                                mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            Else
                                mCONCEPTOS.Item("DPEND").Total = Nothing
                            End If
                            .Cap1 = mCONCEPTOS.Item("DPEND").Total
                            .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            ' The movement lies outside the previous period, so DPEND keeps
                            ' whatever count it already holds.
                            .Cap1 = mCONCEPTOS.Item("DPEND").Total
                            .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DPEND").Total
                        .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06_Faltas : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' For extra quarters "04", captured Cap1 counts are priced at gPARAMS02.CuartosExtras each;
    ''' for example, 4 at a rate of 50 give 200. Cap2 or Cap3 are taken as amounts, and uncaptured
    ''' the Total is left untouched.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("04")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        .Total = .Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                End If
                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_04_CuartosExtras : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Absences "06" follow the day-counter pattern with "DAUS". Captured days are mirrored into
    ''' DAUS, uncaptured days are read from it, and the days are paid at SueldoDiario; Cap2 and Cap3
    ''' are fixed amounts.
    ''' </summary>
    Public Function p_06_Faltas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("06")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DAUS").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DAUS").Total
                    .Total = mCONCEPTOS.Item("DAUS").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06_Faltas : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Unpaid leave "06A" follows the same day-counter pattern, with "DIPE" as its counter.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("06A")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DIPE").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIPE").Total
                    .Total = mCONCEPTOS.Item("DIPE").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06A_PermisoSinGoce : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Paid leave "06B" follows the same day-counter pattern, with "DICG" as its counter.
    ''' </summary>
    Public Function p_06B_PermisoConGoce(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("06B")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DICG").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DICG").Total
                    .Total = mCONCEPTOS.Item("DICG").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06B_PermisoConGoce : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "02B", with "DINCAP" as day counter. When uncaptured, the total uses the Cap1
    ''' just copied, which equals the DINCAP total.
    ''' </summary>
    Public Function p_07_IncapacidadGeneral(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("02B")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DINCAP").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept "07A" follows the same day-counter pattern, with "DINCS" as its counter.
    ''' </summary>
    Public Function p_07A_IncapacidadGeneralSub(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("07A")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DINCS").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCS").Total
                    .Total = mCONCEPTOS.Item("DINCS").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_07A_IncapacidadGeneralSub : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "02C", with "DIASM" as day counter, in the same pattern.
    ''' </summary>
    Public Function p_07B_IncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("02C")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DIASM").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "02D", with "DIAST" as day counter, in the same pattern.
    ''' </summary>
    Public Function p_07C_IncapacidadRiesgo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado() Then
                    If .Cap1 <> Nothing Then
                        mCONCEPTOS.Item("DIAST").Total() = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = Nothing
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = Nothing
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Computes overtime, holiday and rest-day pay for concepts "10", "11", "17" and "18". Time
    ''' entries are first summed into one aggregate per week. Each non-truncated week is then priced
    ''' through the helpers and added into the concept totals, into the exempt mirrors EX10, EX17
    ''' and EX18, and into the taxable accumulator PGR1, with the exempt parts finally folded into
    ''' EXEN.
    ''' </summary>
    Public Overridable Function p_10_HorasExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim mHrs, tHrs As CLS_TIEMPoEXTRA
        Dim mHrsColl As CLS_TIEMPoEXTRA_COLLECTION

        Dim mresult() As Double
        Dim mresult1() As Double
        Dim mresult2() As Double
        Dim mresult3() As Double

        Dim nExentos As Double
        Dim semanaactual As Integer


        ' With no time entries, nothing is reset or computed.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            With mCONCEPTOS

                ' Only these three totals are reset. Cap1 and Exento of "10", all fields of "17"
                ' and "18", their EX mirrors, PGR1 and EXEN are added onto their current values.
                .Item("10").Total = Nothing
                .Item("EX10").Total = Nothing
                .Item("11").Total = Nothing

                mHrsColl = New CLS_TIEMPoEXTRA_COLLECTION

                ' Entries of one week must be adjacent, because each entry is compared only with
                ' the previous entry's week. A new week opens an aggregate keyed by the week
                ' number as text, and a repeat fetches it by that key. semanaactual starts at 0,
                ' so a first entry whose Semana is 0 takes the lookup branch.
                For Each mHrs In mCONCEPTOSHrs
                    If (mHrs.Semana <> semanaactual) Then
                        tHrs = New CLS_TIEMPoEXTRA
                        tHrs.ClaveConcepto = mHrs.Semana.ToString
                    Else
                        tHrs = mHrsColl.Item(mHrs.Semana.ToString)
                    End If
                    tHrs.DescansoActuales += mHrs.DescansoActuales
                    tHrs.DescansoAnteriores += mHrs.DescansoAnteriores
                    tHrs.DescansoTotal += mHrs.DescansoTotal

                    tHrs.FestivoActual += mHrs.FestivoActual
                    tHrs.FestivoAnteriores += mHrs.FestivoAnteriores
                    tHrs.FestivoTotal += mHrs.FestivoTotal

                    tHrs.HorasExtraActuales += mHrs.HorasExtraActuales
                    tHrs.HorasExtraAnteriores += mHrs.HorasExtraAnteriores
                    tHrs.HorasExtraTotales += mHrs.HorasExtraTotales

                    tHrs.ClavePeriodo = mHrs.ClavePeriodo
                    tHrs.Semana = mHrs.Semana
                    ' A week counts as truncated if any of its entries is truncated.
                    tHrs.IsSemanaTrunca = tHrs.IsSemanaTrunca Or mHrs.IsSemanaTrunca
                    ' The aggregate is added once, after its first entry is summed; later entries
                    ' of the same week update that object in place.
                    If mHrs.Semana <> semanaactual Then mHrsColl.Add(tHrs)

                    semanaactual = mHrs.Semana
                Next

                For Each mHrs In mHrsColl
                    ' nExentos = 1 and a MontoAnterior of 0 give each week its own exempt cap, so
                    ' the cap is not carried from one week to the next.
                    nExentos = 1
                    ' The first 9 current overtime hours of the week are double and the rest
                    ' triple, so 12 hours give 9 double and 3 triple, and 6 hours give 6 and 0.
                    ' Only HorasExtraActuales is split; the previous and total hour fields are
                    ' summed but not used here.
                    mHrs.HorasExtraDobles += IIf(mHrs.HorasExtraActuales >= 9, 9, mHrs.HorasExtraActuales)
                    mHrs.HorasExtraTriples += IIf(mHrs.HorasExtraActuales >= 9, mHrs.HorasExtraActuales - 9, 0)

                    ' The truncated-week check reads the current week entry.
                    If Not mHrs.IsSemanaTrunca Then
                        ' HORAS EXTRA SEMANALES
                        mresult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHrs.HorasExtraDobles, 0, nExentos, .Item("10").Exento_UMA)
                        ' The helper returns slot 0 as the amount, slot 1 as the exempt part and
                        ' slot 2 as the taxable part. The exempt part feeds both EX10 and Exento,
                        ' and the taxable part feeds PGR1.
                        .Item("10").Cap1 += mHrs.HorasExtraDobles
                        .Item("10").Total += mresult(0)
                        .Item("EX10").Total += mresult(1)
                        .Item("PGR1").Total += mresult(2)
                        .Item("10").Exento += mresult(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ' Triple hours have no exempt part, so their full amount goes to Total and
                        ' PGR1, and Exento of "11" is cleared.
                        mresult1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHrs.HorasExtraTriples)
                        .Item("11").Cap1 += mHrs.HorasExtraTriples
                        .Item("11").Total += mresult1(0)
                        .Item("PGR1").Total += mresult1(2)

                        .Item("11").Exento = Nothing
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        ' Holiday hours are priced by SUB_FESTIVO_ with the "17" UMA flag, and its
                        ' slots are distributed like the double-hours result.
                        mresult2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHrs.FestivoActual, 0, nExentos, .Item("17").Exento_UMA)
                        .Item("17").Cap1 += mHrs.FestivoActual
                        .Item("17").Total += mresult2(0)
                        .Item("EX17").Total += mresult2(1)
                        .Item("PGR1").Total += mresult2(2)
                        .Item("17").Exento += mresult2(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        ' Rest days use SUB_DESCANSO_ with the "18" UMA flag and the same slot
                        ' layout.
                        mresult3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHrs.DescansoActuales, 0, nExentos, .Item("18").Exento_UMA)
                        .Item("18").Cap1 += mHrs.DescansoActuales
                        .Item("18").Total += mresult3(0)
                        .Item("EX18").Total += mresult3(1)
                        .Item("PGR1").Total += mresult3(2)
                        .Item("18").Exento += mresult3(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                Next

                ' EXEN takes the three exempt totals after the week loop, so it also includes any
                ' EX17 or EX18 value held before this call.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With


        Catch ex As System.Exception
            ' A failing helper shows its own message and returns Nothing, so indexing its result
            ' raises an error that ends up here.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes triple-time pay at SueldoDiario / 8 per hour, tripled; SueldoDiario 800 and 3 hours
    ''' give 900. Slot 2 (taxable) equals slot 0, and slot 1 (exempt) stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()

        Dim mresult(0 To 3) As Double

        Try

            With mTRABAJADOR
                mresult(0) = .SueldoDiario / 8 * 3 * Horas
                mresult(2) = mresult(0)
                mresult(2) = mresult(0)

                Return mresult
            End With

        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes double-time pay at SueldoDiario / 8 × 2 per hour, with an exempt portion. At or
    ''' below SalarioMinimoDf the whole amount is exempt and the taxable slot stays 0. Above it,
    ''' half is exempt, up to a cap of five daily UMA or minimum wages times nExentos. Example:
    ''' SueldoDiario 800 and 9 hours give 1800, whose half is 900, so with a cap of 500 the exempt
    ''' part is 500 and the taxable part 1300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, ExentoUMA As Boolean) As Double()

        Dim mresult(0 To 3) As Double
        Dim ExentoHrs As Double

        Try
            With mTRABAJADOR
                ' ExentoUMA picks UMA_Diario instead of SalarioMinimoDf as the base of the cap.
                ExentoHrs = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                mresult(0) = .SueldoDiario / 8 * 2 * Horas

                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mresult(1) = mresult(0)
                Else
                    If mresult(0) / 2 <= ExentoHrs Then
                        mresult(1) = mresult(0) / 2
                        mresult(2) = mresult(0) / 2
                    Else
                        mresult(1) = ExentoHrs
                        mresult(2) = mresult(0) - ExentoHrs
                    End If
                End If

                Return mresult
            End With

        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Computes rest-day pay at twice the daily salary per day, split like double hours.
    ''' MontoAnterior counts as exempt already used and lowers the remaining cap. Example:
    ''' SueldoDiario 800 and 1 day give 1600, whose half is 800, so with a cap of 500 and
    ''' MontoAnterior 0 the exempt part is 500 and the taxable part 1100.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()

        Dim mresult(0 To 3) As Double
        Dim ExentoHrs As Double

        Try
            With mTRABAJADOR
                ExentoHrs = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                mresult(0) = .SueldoDiario * 2 * Dias
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mresult(1) = mresult(0)
                Else
                    ' Half the amount plus the earlier exemption is compared with the cap, so
                    ' earlier exemptions shrink this one.
                    If mresult(0) / 2 + MontoAnterior <= ExentoHrs Then
                        mresult(1) = mresult(0) / 2
                        mresult(2) = mresult(0) / 2
                    Else
                        mresult(1) = ExentoHrs - MontoAnterior
                        mresult(2) = mresult(0) - ExentoHrs + MontoAnterior
                    End If
                End If

                Return mresult
            End With
        Catch ex As System.Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message())
        End Try

    End Function

End Class
