Option Strict Off
Option Explicit On

Imports System
Imports CANT = System.Int32
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.COMMON
Imports LORVAVEX.ESPIRIT.COMMON.NOMINA.CONCEPTOS
Imports LORVAVEX.ESPIRIT.COMMON.NOMINA.CONCEPTOS.ISR
Imports LORVAVEX.ESPIRIT.COMMON.NOMINA.CONCEPTOS.IMSS_INFONAVIT
Imports LORVAVEX.ESPIRIT.COMMON.NOMINA.CONCEPTOS.RHMSS
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports LORVAVEX.MINETRA.SIRH
Imports LORVAVEX.MINETRA.SIRH.BASE_PERSONAL


Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes pending days owed from the previous period and their pay: the day count lands in
    ''' DPEND.Total and 05.Cap1, the money in 05.Total, and every path that does not throw ends with
    ''' 05 wholly taxable.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) _
                                    As Object

        Try
            With mCONCEPTOS
                ' Both totals start at zero on each call, so any path that sets nothing leaves no
                ' pending days and no pay. Such paths include a capture of zero and an operation
                ' other than N.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' Precedence: captured days in DPEND win over a captured amount in 05, and either
                ' wins over the automatic computation.
                If (.Item("DPEND").Capturado) Then
                    If (.Item("DPEND").Cap1 <> 0) Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Captured days are multiplied by the daily salary: 3 days at a
                        ' SueldoDiario of 200 gives 600, while 05.Cap1 keeps the day count 3.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (.Item("05").Capturado) Then
                    If (.Item("05").Cap1 <> 0) Then
                        ' A captured 05 is taken as money directly, without multiplying by salary,
                        ' and its Cap1 then holds that amount rather than a day count.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    ' Automatic pending days are only computed for operation N, ignoring
                    ' surrounding spaces; a Nothing operation throws into the handler below.
                    If (Operacion.Trim() = "N") Then
                        ' Applies only when nothing was paid in the previous period and the last
                        ' movement code is A or R; VB And and Or evaluate every operand here.
                        If (mTRABAJADOR.PercPeriodoAnt = 0 And
                            (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then

                            ' The movement date must fall inside the previous period, both ends
                            ' inclusive; otherwise no pending days are computed.
                            If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                                ' DateDiff counts calendar days from the movement date up to the
                                ' start of the current period, counting the movement day but not
                                ' the start day: a movement on the 10th with the period starting
                                ' on the 16th gives 6.
                                .Item("DPEND").Total =
                                    (DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov,
                                              mPERIODO.FechaInicial))
                                ' A movement dated after the current period start yields a
                                ' negative count, which is clamped to zero.
                                If (.Item("DPEND").Total < 0) Then
                                    .Item("DPEND").Total = 0
                                End If


                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf (mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "") Then
                            ' With no movement code, the hire date takes the place of the movement
                            ' date, with the same in-period test, day count and clamp.
                            If (mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                                .Item("DPEND").Total =
                                    (DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso,
                                              mPERIODO.FechaInicial))
                                If (.Item("DPEND").Total < 0) Then
                                    .Item("DPEND").Total = 0
                                End If


                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If

                End If

                ' Pending-day pay is never exempt, so the whole 05 total is taxable on every path.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed; items already written before the failure keep
            ' their new values.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For refund concept 06, a captured amount replaces Total; otherwise Total keeps the value it
    ''' already had. In both cases the whole total is exempt and nothing is taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                       As Object

        Try
            With mCONCEPTOS
                If (.Item("06").Capturado) Then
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
    ''' Concept 07 uses a captured amount if present, else its existing Total. It treats that total
    ''' as fully taxable and adds it into PGR1, so each call adds it to PGR1 again.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                     As Object

        Try
            With mCONCEPTOS
                If (.Item("07").Capturado) Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_07_CompensacionRET for concept 08: captured amount or existing total, fully
    ''' taxable, and added into PGR1 on every call.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                     As Object

        Try
            With mCONCEPTOS
                If (.Item("08").Capturado) Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Tops up concept 31 to a minimum of 16 daily base amounts. The difference becomes concept
    ''' 08A, is fully taxable and is added into PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object

        Try
            With mCONCEPTOS

                Dim AsignacionMinima As Double

                ' Reset so that when nothing qualifies below, 08A ends at zero rather than keeping
                ' an old value.
                .Item("08A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                If (.Item("08A").Capturado) Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The minimum is 16 times the daily UMA when AplicaUma is exactly SI,
                    ' otherwise 16 times SalarioMinimoDf; a daily base of 100 gives 1600. IIf
                    ' evaluates both arguments before choosing.
                    AsignacionMinima =
                        Microsoft.VisualBasic.IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario,
                                                  gPARAMS02.SalarioMinimoDf) * 16

                    ' Only a nonzero 31 below the minimum earns compensation: with 31 at 1200 and
                    ' a minimum of 1600, 08A is 400. A zero 31 gets none, and so does any 31 at or
                    ' above the minimum.
                    If (.Item("31").Total <> 0 And .Item("31").Total < AsignacionMinima) Then
                        .Item("08A").Total = AsignacionMinima - .Item("31").Total
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes double overtime (10), triple overtime (11), festive work (17), rest-day work (18)
    ''' and fixed overtime (10C) from the time records, week by week. Each week group gets a fresh
    ''' exempt budget, PagoSemanal, which concepts 10, 17, 18 and 10C draw from in that order.
    ''' AcumEx carries the exempt amount accumulated within the week into the helpers.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) _
                                               As Object

        Dim mPERIODOHrs As CLS_TIEMPoEXTRA

        Dim mTiempoExtra As CLS_TIEMPoEXTRA
        Dim mTiempoExtraCOLL As CLS_TIEMPoEXTRA_COLLECTION

        Dim mHorasDobles() As Double
        Dim mHorasTriples() As Double
        Dim mFestivo() As Double
        Dim mDescanso() As Double
        Dim mHorasFijas() As Double


        ' VARIABLES AUXILIARES
        Dim HorasTope As Integer
        Dim nDias As Double
        Dim nExentos As Integer
        Dim AcumEx As Double

        Dim Semana As Integer
        Dim nSemana As Integer

        Dim MontoExento As Double
        Dim PagoSemanal As Double
        Dim HorasAux As Double

        ' With no time records nothing is reset or computed, so all overtime concepts keep their
        ' prior values.
        If Not (mCONCEPTOSHrs Is Nothing) Then

            Try

                With mPERIODO
                    With mCONCEPTOS

                        ' Only these three totals are reset; the other items written below (17,
                        ' 18, 10C, the exempt items and every Cap1) are added onto what they
                        ' already hold.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0

                        .Item("11").Total = 0

                        AcumEx = 0

                        ' The first pass merges consecutive records of the same week into one
                        ' summary record, keyed by the week number as text. A record whose week
                        ' differs from the previous record's opens a new group, so a week's
                        ' records must be adjacent to end up together.
                        mTiempoExtraCOLL = New CLS_TIEMPoEXTRA_COLLECTION
                        nSemana = 0
                        For Each mTiempoExtra In mCONCEPTOSHrs

                            ' Counts records, not weeks: three records across two weeks give 3.
                            ' This count is later passed to the helpers as nDias.
                            nSemana = nSemana + 1

                            If mTiempoExtra.Semana <> Semana Then
                                mPERIODOHrs = New CLS_TIEMPoEXTRA
                                mPERIODOHrs.ClaveConcepto = mTiempoExtra.Semana.ToString()

                            Else
                                ' A repeated week reuses the group already stored under its key,
                                ' so the sums below continue from that group's totals.
                                mPERIODOHrs = mTiempoExtraCOLL.Item(mTiempoExtra.Semana.ToString())

                            End If

                            mPERIODOHrs.DescansoActuales = mPERIODOHrs.DescansoActuales + mTiempoExtra.DescansoActuales
                            mPERIODOHrs.DescansoAnteriores = mPERIODOHrs.DescansoAnteriores + mTiempoExtra.DescansoAnteriores
                            mPERIODOHrs.DescansoTotal = mPERIODOHrs.DescansoTotal + mTiempoExtra.DescansoTotal

                            mPERIODOHrs.FestivoActual = mPERIODOHrs.FestivoActual + mTiempoExtra.FestivoActual
                            mPERIODOHrs.FestivoAnteriores = mPERIODOHrs.FestivoAnteriores + mTiempoExtra.FestivoAnteriores
                            mPERIODOHrs.FestivoTotal = mPERIODOHrs.FestivoTotal + mTiempoExtra.FestivoTotal

                            mPERIODOHrs.HorasExtraActuales = mPERIODOHrs.HorasExtraActuales + mTiempoExtra.HorasExtraActuales
                            mPERIODOHrs.HorasExtraAnteriores = mPERIODOHrs.HorasExtraAnteriores + mTiempoExtra.HorasExtraAnteriores
                            mPERIODOHrs.HorasExtraTotales = mPERIODOHrs.HorasExtraTotales + mTiempoExtra.HorasExtraTotales
                            mPERIODOHrs.HorasExtra_fijas = mPERIODOHrs.HorasExtra_fijas + mTiempoExtra.HorasExtra_fijas
                            ' A week group is truncated if any of its records is.
                            mPERIODOHrs.IsSemanaTrunca = mPERIODOHrs.IsSemanaTrunca Or mTiempoExtra.IsSemanaTrunca

                            ' The period key and week come from the last record merged into the
                            ' group.
                            mPERIODOHrs.ClavePeriodo = mTiempoExtra.ClavePeriodo
                            mPERIODOHrs.Semana = mTiempoExtra.Semana

                            If mTiempoExtra.Semana <> Semana Then
                                mTiempoExtraCOLL.Add(mPERIODOHrs)
                            End If

                            ' Remembers the week just merged so the next record can tell whether
                            ' it starts a new group.
                            Semana = mTiempoExtra.Semana

                        Next mTiempoExtra

                        ' Reset so the week-change test below starts fresh; AcumEx is already zero
                        ' for the first group.
                        Semana = 0
                        ' The daily base for the exempt budget is UMA when concept 10 is flagged
                        ' Exento_UMA, else SalarioMinimoDf. The same flag goes to the doubles
                        ' helper, while 17, 18 and 10C pass their own flags.
                        MontoExento =
                            Microsoft.VisualBasic.IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario,
                                                      gPARAMS02.SalarioMinimoDf)

                        For Each mTiempoExtra In mTiempoExtraCOLL

                            ' The budget is 10 daily bases when the period category starts with Q
                            ' and 5 otherwise, recomputed for each week group: a base of 100 with
                            ' category Q gives PagoSemanal 1000.
                            nExentos =
                                Microsoft.VisualBasic.IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            PagoSemanal = MontoExento * nExentos
                            ' AcumEx restarts when the week changes. Semana is only updated at the
                            ' end of a non-truncated group, so after a truncated group the
                            ' comparison is against the last non-truncated week.
                            If mTiempoExtra.Semana <> Semana Then
                                AcumEx = 0
                            End If

                            '********** HORAS EXTRAS DOBLES **********

                            nDias = nSemana
                            ' Actual overtime hours are split at 36: 40 hours add 36 to doubles
                            ' and 4 to triples, while 30 hours add 30 to doubles and none to
                            ' triples. The split adds onto whatever the group already held.
                            HorasTope = 36
                            mTiempoExtra.HorasExtraDobles = mTiempoExtra.HorasExtraDobles +
                                                            Microsoft.VisualBasic.IIf(
                                                                mTiempoExtra.HorasExtraActuales >= HorasTope, HorasTope,
                                                                mTiempoExtra.HorasExtraActuales)

                            '********** HORAS EXTRAS TRIPLES **********
                            mTiempoExtra.HorasExtraTriples = mTiempoExtra.HorasExtraTriples +
                                                             Microsoft.VisualBasic.IIf(
                                                                 mTiempoExtra.HorasExtraActuales >= HorasTope,
                                                                 mTiempoExtra.HorasExtraActuales - HorasTope, 0)

                            ' While the current group is marked as a truncated week, nothing in
                            ' this block is paid or exempted for it.
                            If Not (mTiempoExtra.IsSemanaTrunca) Then

                                '********** HORAS EXTRAS DOBLES **********
                                mHorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                                                                          mTiempoExtra.HorasExtraDobles, 0,
                                                                          CInt(nDias), AcumEx,
                                                                          .Item("10").Exento_UMA)

                                ' Cap1 accumulates hours, while Total accumulates the money from
                                ' element 0 of the helper result.
                                .Item("10").Cap1 = .Item("10").Cap1 + mTiempoExtra.HorasExtraDobles
                                .Item("10").Total = .Item("10").Total + mHorasDobles(0)

                                AcumEx = AcumEx + mHorasDobles(3)

                                HorasAux = mHorasDobles(1)
                                ' If the exempt doubles reach the remaining budget, only the
                                ' remaining budget is exempted and the budget is used up: a budget
                                ' of 1000 with an exempt part of 1200 exempts 1000.
                                If HorasAux >= PagoSemanal Then
                                    .Item("EX10").Total = .Item("EX10").Total + PagoSemanal
                                    .Item("10").Exento = .Item("10").Exento + PagoSemanal
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    PagoSemanal = 0
                                Else
                                    ' Otherwise the whole exempt part is exempted, the taxable
                                    ' excess goes to PGR1 and the budget shrinks: a budget of 1000
                                    ' with an exempt part of 400 leaves 600 for later concepts.
                                    .Item("EX10").Total = .Item("EX10").Total + mHorasDobles(1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + mHorasDobles(2)
                                    .Item("10").Exento = .Item("10").Exento + mHorasDobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    PagoSemanal = PagoSemanal - mHorasDobles(1)
                                    ' Clamp so the budget never goes negative.
                                    PagoSemanal = Microsoft.VisualBasic.IIf(PagoSemanal <= 0, 0, PagoSemanal)
                                End If

                                '********** HORAS EXTRAS TRIPLES **********
                                mHorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR,
                                                                             mTiempoExtra.HorasExtraTriples)

                                ' Triple hours are all taxable: their pay goes into PGR1, and
                                ' Exento of 11 is set to zero for each week.
                                .Item("11").Cap1 = .Item("11").Cap1 + mTiempoExtra.HorasExtraTriples
                                .Item("11").Total = .Item("11").Total + mHorasTriples(0)

                                .Item("PGR1").Total = .Item("PGR1").Total + mHorasTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '********** Festivo **********
                                mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoExtra.FestivoActual, 0,
                                                        nDias, AcumEx, .Item("17").Exento_UMA)

                                ' The festive result is used like the doubles one: element 0 is
                                ' pay, element 1 is the exempt candidate and element 3 is the
                                ' amount added to AcumEx.
                                .Item("17").Cap1 = .Item("17").Cap1 + mTiempoExtra.FestivoActual
                                .Item("17").Total = .Item("17").Total + mFestivo(0)

                                AcumEx = AcumEx + mFestivo(3)

                                HorasAux = mFestivo(1)
                                ' Enters when the exempt candidate reaches the budget, or when
                                ' budget remains and there is both festive pay and festive hours.
                                If HorasAux >= PagoSemanal Or (PagoSemanal > 0 And .Item("17").Total <> 0 And
                                                               mTiempoExtra.FestivoActual > 0) Then
                                    ' With budget left, the full candidate is exempted rather than
                                    ' capped at the budget, and the budget is used up: a budget of
                                    ' 300 with a candidate of 500 exempts 500.
                                    If PagoSemanal > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + mFestivo(1)
                                        .Item("17").Exento = .Item("17").Exento + mFestivo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        PagoSemanal = 0
                                    ElseIf (.Item("17").Total <> 0 And HorasAux > 0) Then

                                        ' With the budget already spent, festive pay stays fully
                                        ' taxable; Gravado is still recomputed against the total
                                        ' accumulated so far.
                                        .Item("EX17").Total = .Item("EX17").Total + 0
                                        .Item("17").Exento = .Item("17").Exento + 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        PagoSemanal = 0
                                    End If

                                Else
                                    ' Below the budget and without both festive pay and hours, a
                                    ' nonzero candidate is exempted in full and deducted from the
                                    ' budget, clamped at zero.
                                    If HorasAux <> 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + HorasAux
                                        .Item("17").Exento = .Item("17").Exento + HorasAux
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        PagoSemanal = PagoSemanal - HorasAux
                                        PagoSemanal = Microsoft.VisualBasic.IIf(PagoSemanal <= 0, 0, PagoSemanal)
                                    Else
                                        If (.Item("17").Total <> 0 And HorasAux > 0) Then
                                            .Item("EX17").Total = .Item("EX17").Total + 0
                                            .Item("17").Exento = .Item("17").Exento + 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            PagoSemanal = 0
                                        End If

                                    End If

                                End If
                                '********** DESCANSO **********
                                mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoExtra.DescansoActuales, 0,
                                                          nDias, AcumEx, .Item("18").Exento_UMA)

                                ' Cap1 gathers rest-day hours and Total gathers the pay from
                                ' element 0.
                                .Item("18").Cap1 = .Item("18").Cap1 + mTiempoExtra.DescansoActuales
                                .Item("18").Total = .Item("18").Total + mDescanso(0)

                                AcumEx = AcumEx + mDescanso(3)

                                ' The budget test uses element 3, the same amount added to AcumEx,
                                ' while the middle branch below exempts element 1.
                                HorasAux = mDescanso(3)
                                ' When element 3 reaches a positive remaining budget, exactly the
                                ' remaining budget is exempted and the budget is spent.
                                If HorasAux >= PagoSemanal And PagoSemanal > 0 Then
                                    'agregado el 11/ene/2020 para descanso laborado reducido incluya UMA, tomado de omitida
                                    .Item("EX18").Total = .Item("EX18").Total + PagoSemanal
                                    .Item("18").Exento = .Item("18").Exento + PagoSemanal
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    PagoSemanal = 0
                                ElseIf HorasAux > 0 And PagoSemanal > 0 And HorasAux < PagoSemanal Then
                                    .Item("EX18").Total = .Item("EX18").Total + mDescanso(1)
                                    .Item("18").Exento = .Item("18").Exento + mDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    PagoSemanal = PagoSemanal - mDescanso(1)
                                    PagoSemanal = Microsoft.VisualBasic.IIf(PagoSemanal <= 0, 0, PagoSemanal)
                                Else
                                    ' When 18 has pay and element 3 is not negative, but neither
                                    ' branch above applied, nothing more is exempted and the
                                    ' budget is set to zero. Fixed overtime then gets no exemption
                                    ' this week.
                                    If .Item("18").Total <> 0 And HorasAux >= 0 Then
                                        .Item("EX18").Total = .Item("EX18").Total + 0
                                        .Item("18").Exento = .Item("18").Exento + 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        PagoSemanal = 0
                                    End If

                                End If

                                '********** HORAS EXTRAS FIJAS  **********
                                mHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                                                                        mTiempoExtra.HorasExtra_fijas, 0,
                                                                        CInt(nDias), AcumEx,
                                                                        .Item("10C").Exento_UMA)

                                ' Fixed overtime draws from the rest of the same budget, and its
                                ' exempt part is also added to EX10, shared with double overtime.
                                .Item("10C").Cap1 = .Item("10C").Cap1 + mTiempoExtra.HorasExtra_fijas
                                .Item("10C").Total = .Item("10C").Total + mHorasFijas(0)

                                ' Element 1 of the fixed-hours result serves both as the AcumEx
                                ' increment and as the exempt amount tested against the budget.
                                AcumEx = AcumEx + mHorasFijas(1)
                                HorasAux = mHorasFijas(1)
                                If HorasAux >= PagoSemanal And PagoSemanal > 0 Then
                                    .Item("EX10").Total = .Item("EX10").Total + PagoSemanal
                                    .Item("10C").Exento = .Item("10C").Exento + PagoSemanal
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    PagoSemanal = 0
                                ElseIf HorasAux > 0 And PagoSemanal > 0 And HorasAux < PagoSemanal Then
                                    .Item("EX10").Total = .Item("EX10").Total + mHorasFijas(1)
                                    .Item("10C").Exento = .Item("10C").Exento + mHorasFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    PagoSemanal = PagoSemanal - mDescanso(1)
                                    PagoSemanal = Microsoft.VisualBasic.IIf(PagoSemanal <= 0, 0, PagoSemanal)
                                Else
                                    ' Same fallback as rest-day pay: when 10C has pay and nothing
                                    ' was exempted above, the budget is zeroed.
                                    If .Item("10C").Total <> 0 And HorasAux >= 0 Then
                                        .Item("EX10").Total = .Item("EX10").Total + 0
                                        .Item("10C").Exento = .Item("10C").Exento + 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        PagoSemanal = 0
                                    End If

                                End If

                                ' ACUMULO LA SEMANA PROCESADA
                                Semana = mTiempoExtra.Semana
                            End If

                        Next mTiempoExtra

                        ' EXEN is added to, not set, so it grows by all three exempt totals,
                        ' including any EX17 and EX18 values held before this call.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

                    End With

                End With

            Catch ex As Exception
                ' An exception stops the week loop partway and leaves the totals as far as they
                ' got.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function


    ''' <summary>
    ''' Pays triple hours at one eighth of the daily salary times three per hour: SueldoDiario 400
    ''' and 4 hours give 600. Elements 0 and 2 hold that amount and elements 1 and 3 stay zero; zero
    ''' or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As _
        Double()
        Dim mTRABAJADORTmp As CLS_TRABAJADORc
        ' Dim monto(3) gives four elements, indices 0 to 3, all starting at zero.
        Dim monto(3) As Double

        Try
            mTRABAJADORTmp = mTRABAJADOR
            With mTRABAJADORTmp

                If Horas > 0 Then
                    monto(0) = .SueldoDiario / 8 * 3 * Horas

                    monto(2) = monto(0)
                    'monto(2) = PGR1 - concepto de ISR

                    monto(2) = monto(0)

                End If

            End With

            Return monto

        Catch ex As Exception
            ' After the dialog the function returns Nothing, so the caller's indexing of the
            ' result throws into the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime for one week and splits it into exempt and taxable parts. The exempt
    ''' part is limited by a budget of 5 or 10 daily bases and then by the amount AcumEx says the
    ''' week has already exempted. The result holds total pay in 0, exempt in 1, taxable excess in 2
    ''' and the week's accumulated exempt, including this call, in 3; element 4 is never set.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer, ByVal AcumEx As Double,
                                               ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADORTmp As CLS_TRABAJADORc
        Dim mPERIODOTmp As CLS_PERIODO
        Dim monto(4) As Double
        Dim PagoSemanal As Double

        Try
            mTRABAJADORTmp = mTRABAJADOR
            mPERIODOTmp = mPERIODO
            With mTRABAJADORTmp
                If Horas > 0 Then
                    ' Same budget rule as the caller: UMA or SalarioMinimoDf depending on
                    ' ExentoUMA, times 10 for a category starting with Q and 5 otherwise.
                    Dim MontoExento As Double =
                            Microsoft.VisualBasic.IIf(ExentoUMA, gPARAMS02.UMA_Diario,
                                                      gPARAMS02.SalarioMinimoDf)
                    Dim nExentos_ As Double =
                            Microsoft.VisualBasic.IIf(Mid(mPERIODOTmp.Categoria, 1, 1) = "Q", 10, 5)
                    PagoSemanal = MontoExento * nExentos_

                    ' Double pay is the hourly rate SueldoDiario/8 times 2 for each hour:
                    ' SueldoDiario 400 and 10 hours give 1000.
                    monto(0) = .SueldoDiario / 8 * 2 * Horas
                    'monto(0) = Calculo total + Split 2 Hrs Extras dobles 100%

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below SalarioMinimoDf the whole pay is exempt and element 2 stays
                        ' zero.
                        monto(1) = monto(0)
                        'monto(1) = Tope de los 6 días

                        monto(3) = monto(0)
                    Else

                        ' Above the minimum, half the pay is exempt up to the budget. With a
                        ' budget of 1000, pay of 1000 gives 500 exempt and 500 taxable, while pay
                        ' of 3000 gives 1000 exempt and 2000 taxable.
                        If monto(0) / 2 <= PagoSemanal Then
                            monto(1) = monto(0) / 2
                            'monto(1) = Tope de los 6 días

                            monto(2) = monto(0) / 2
                            'monto(2) = Excedente 50%

                            monto(3) = monto(0) / 2
                            'monto(3) = Acumulativo de los 6 dias
                        Else
                            monto(1) = PagoSemanal 'Menor a 5 SMG la sem
                            'monto(1) = Tope de los 6 días

                            monto(2) = monto(0) - PagoSemanal
                            'monto(2) = Excedente total

                            monto(3) = PagoSemanal
                            'monto(3) = Acumulativo de los 6 dias
                        End If
                    End If


                    'Se verifica si calculo total, supera el limite de los 7 dias
                    'para obtener los gravados que llevan el (%)
                    'Ejm: 1546.00 * 6 = 9276

                    'Valindonos de la variable (AcumEx) de procedencia se verifica
                    'si al adicionar los valores exentos con el valor (50%) Es menor/igual 
                    'al valor de los 6 dias, en dado caso de que sea mayor se realiza la sig resta
                    'De la semana procesada, ej. (7 Días-6 dias) = 1 día y se toma su acumulado (AcumEx)
                    'Resultado de las horas extras dobles DEL DIA 7 del 50% que fueron exentos

                    If AcumEx + monto(3) > PagoSemanal Then
                        ' Caps by the week's running exempt total: with AcumEx 700, a candidate of
                        ' 500 and a budget of 1000, only 300 is exempt and element 3 becomes 1000.
                        ' If AcumEx already exceeds the budget, the exempt part is 0.
                        monto(1) = PagoSemanal - AcumEx
                        'monto(1) = Valor exento del ultimo día

                        If monto(1) < 0 Then
                            monto(1) = 0
                        End If

                        monto(3) = PagoSemanal
                        'monto(3) = Acumulativo de los (7) dias
                    Else
                        ' Still within the budget, the running total grows by this call's exempt
                        ' amount: 200 + 500 = 700.
                        monto(3) = AcumEx + monto(3)
                    End If

                End If
            End With

            Return monto

        Catch ex As Exception
            ' Returns Nothing after the dialog, which the caller's indexing turns into an
            ' exception in its own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime with the daily salary divided by 7 instead of 8. The budget is always
    ''' 5 daily bases, whatever the category. The split follows the doubles helper but without the
    ''' AcumEx cap, so element 3 is only this call's exempt amount.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double, ByVal MontoAnterior As Double,
                                              ByVal nExentos As Integer, ByVal AcumEx As Double,
                                              ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADORTmp As CLS_TRABAJADORc
        Dim monto(4) As Double
        Dim PagoSemanal As Double

        Try
            mTRABAJADORTmp = mTRABAJADOR
            With mTRABAJADORTmp
                If Horas > 0 Then
                    PagoSemanal =
                        Microsoft.VisualBasic.IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5

                    ' SueldoDiario 350 and 3 hours give 350/7*2*3 = 300.
                    monto(0) = .SueldoDiario / 7 * 2 * Horas
                    'monto(0) = Calculo total + Split 2 Hrs Extras dobles 100%

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        monto(1) = monto(0)
                        'monto(1) = Tope de los 5 días

                        monto(3) = monto(0)
                    Else
                        ' Half the pay is exempt up to the budget: a base of 100 gives a budget of
                        ' 500, so pay of 1200 gives 500 exempt and 700 taxable.
                        If monto(0) / 2 <= PagoSemanal Then
                            monto(1) = monto(0) / 2
                            'monto(1) = Tope de los 5 días

                            monto(2) = monto(0) / 2
                            'monto(2) = Excedente 50%

                            monto(3) = monto(0) / 2
                            'monto(3) = Acumulativo de los 5 dias

                        Else
                            monto(1) = PagoSemanal
                            'monto(1) = Tope de los 5 días

                            monto(2) = monto(0) - PagoSemanal
                            'monto(2) = Excedente total

                            monto(3) = PagoSemanal
                            'monto(3) = Acumulativo de los 5 dias

                        End If


                    End If

                End If

            End With

            Return monto

        Catch ex As Exception
            ' As in the other helpers, an exception yields Nothing after the dialog.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
