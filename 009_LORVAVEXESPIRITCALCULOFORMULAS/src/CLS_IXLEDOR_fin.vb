Imports System
Imports System.Data
Imports System.Windows.Forms

Imports Microsoft.VisualBasic


''' <summary>
''' Extends CLS_IXLEDOR. The three Overridable methods declared here, d_51_ISPT_ProyectaSUBSMen_FIN,
''' c_DINCAP_DiasIncapacidadEGFIN and c_DIASF_DiasFaltaInjustificada_FIN, can be replaced by a
''' derived class, and ProcesarCalculoFiniquito reaches them through virtual dispatch.
''' </summary>
Public Class CLS_IXLEDOR_fin
    Inherits CLS_IXLEDOR

    Private OPERACION As String

    ''' <summary>
    ''' 10   HORAS_EXTRAS
    '''bloque1
    '''prestaciones exentas
    '''pGR1 INICIALIZO PGR1
    '''cap1 y cap2
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSHrs"></param>
    ''' <remarks></remarks>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concepts 10, 11 and EX10 are zeroed first, but 17, 18, EX17, EX18 and PGR1 are not. A 17
        ' or 18 whose own branch does not run therefore keeps its prior values, and PGR1 receives
        ' the taxed shares on top of whatever earlier steps put there. All three exempt splits
        ' draw on one shared ceiling, which is why 10 is settled before 17, and 17 before 18.
        Try
            With mTRABAJADOR
                With mCONCEPTOS ' REDEFINO EL CONTEXTO WITH , IMPORTANTE  . REDEFINE AL CONTEXTO WITH
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0
                    ' uh is 1 when Cap1 of concept 10 is below 9 and 2 otherwise, and it scales
                    ' the exempt ceiling for all three concepts, not only for 10. With a daily
                    ' amount of 100, Cap1 = 6 gives a ceiling of 100 * 5 * 1 = 500, while Cap1 =
                    ' 10 gives 1000.
                    Dim uh As Integer = IIf(.Item("10").Cap1 < 9, 1, 2) 'uh=unidad horas extras

                    If .Item("10").Capturado Then
                        ' Cap1 holds a count and Cap2 a ready amount. Cap1 alone prices each unit
                        ' at an eighth of SueldoDiario times 2: SueldoDiario 400 and Cap1 6 give
                        ' 50 * 2 * 6 = 600. When both are set, or neither, Total stays at the zero
                        ' written above.
                        If (.Item("10").Cap1) <> Nothing And .Item("10").Cap2 = 0 Then
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                        End If
                        If .Item("10").Cap1 = Nothing And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If
                        ' The ceiling is the daily amount chosen by Exento_UMA (UMA_Diario when
                        ' true, SalarioMinimoDf otherwise), times 5, times uh.
                        Dim LimiteExentoHrsExtras As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * uh
                        ' When SueldoDiario does not exceed SalarioMinimoDf, the whole amount is
                        ' exempt: EX10 equals the Total, Gravado is 0 and nothing is added to
                        ' PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Otherwise half the amount is exempt as long as that half fits the
                            ' ceiling, and the other half is taxed into PGR1. With a Total of 600
                            ' and a ceiling of 500, half is 300, so EX10 = 300 and PGR1 grows by
                            ' 300.
                            If ((.Item("10").Total) / 2) <= LimiteExentoHrsExtras Then
                                .Item("EX10").Total = (.Item("10").Total) / 2
                                .Item("PGR1").Total += (.Item("10").Total) / 2
                                .Item("10").Exento = (.Item("10").Total) / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                ' Past the ceiling, the exempt part is the whole ceiling and
                                ' everything else is taxed: a Total of 1200 with a ceiling of 500
                                ' gives EX10 = 500 and adds 700 to PGR1.
                                .Item("EX10").Total = LimiteExentoHrsExtras
                                .Item("PGR1").Total += (.Item("10").Total) - LimiteExentoHrsExtras
                                .Item("10").Exento = LimiteExentoHrsExtras
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If
                    End If

                    If .Item("11").Capturado Then
                        ' Concept 11 prices each unit at three eighths of SueldoDiario and is
                        ' entirely taxed: SueldoDiario 400 and Cap1 2 give 50 * 3 * 2 = 300, all
                        ' added to PGR1. It takes no share of the shared ceiling.
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * (.Item("11").Cap1)
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    If .Item("17").Capturado Then
                        If (.Item("17").Cap1) <> Nothing And .Item("17").Cap2 = 0 Then
                            ' Concept 17 prices each unit at two full days of SueldoDiario, with
                            ' no division by 8: SueldoDiario 400 and Cap1 3 give 2400.
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * (.Item("17").Cap1)
                        End If
                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If
                        ' Same ceiling formula as concept 10, including the uh taken from concept
                        ' 10's Cap1.
                        Dim LimiteExentoHrsExtras As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * uh
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The ceiling is shared, so the exempt part already granted to 10
                            ' counts against it. Take a ceiling of 500, EX10 of 300 and a 17 Total
                            ' of 800. Half is 400, and 400 + 300 exceeds 500, so EX17 = 500 - 300
                            ' = 200 and PGR1 grows by 600.
                            If ((.Item("17").Total / 2) + .Item("EX10").Total) <= (LimiteExentoHrsExtras) Then
                                .Item("EX17").Total = (.Item("17").Total) / 2
                                .Item("PGR1").Total += (.Item("17").Total) / 2
                                .Item("17").Exento = (.Item("17").Total) / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                .Item("EX17").Total = (LimiteExentoHrsExtras) - .Item("EX10").Total
                                .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                                .Item("17").Exento = (LimiteExentoHrsExtras) - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If
                    End If

                    If .Item("18").Capturado Then
                        If (.Item("18").Cap1) <> Nothing And .Item("18").Cap2 = 0 Then
                            ' Concept 18 is priced like 17, at two days of SueldoDiario per unit.
                            .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * (.Item("18").Cap1)
                        End If
                        If .Item("18").Cap1 = Nothing And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If
                        Dim LimiteExentoHrsExtras As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * uh
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else

                            ' Both earlier exempt parts, EX10 and EX17, come off the same ceiling.
                            ' Take a ceiling of 500, EX10 of 200, EX17 of 150 and an 18 Total of
                            ' 400. Half is 200, and 200 + 350 = 550 exceeds 500, so EX18 = 500 -
                            ' 200 - 150 = 150 and PGR1 grows by 250.
                            If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= (LimiteExentoHrsExtras) Then
                                .Item("EX18").Total = (.Item("18").Total) / 2
                                .Item("PGR1").Total += (.Item("18").Total) / 2
                                .Item("18").Exento = (.Item("18").Total) / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = (LimiteExentoHrsExtras) - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                                .Item("18").Exento = (LimiteExentoHrsExtras) - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The handler reports the failure under the method's label. The concepts keep every
            ' value assigned before the exception, and the caller goes on with its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits concept 19 into exempt and taxed parts, with an exempt ceiling of one daily amount
    ''' per counted unit. Cap2 takes precedence over Cap1, and only the Cap1 path applies the worker
    ''' exclusions below.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The block is entered when either count is nonzero or the concept is marked
                    ' captured. If only Capturado is set and both counts are zero, neither inner
                    ' branch runs and 19 keeps its earlier values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' The ceiling per unit is UMA_Diario when Exento_UMA is set and
                        ' SalarioMinimoDf otherwise; it is multiplied by the same unit count that
                        ' prices the Total.
                        Dim LimiteExentoPrimaDominical As Double
                        If .Item("19").Cap2 <> 0 Then
                            ' Total = units * SueldoDiario * PrimaDominical, and the exempt
                            ' ceiling = daily amount * units. With Cap2 2, SueldoDiario 500,
                            ' PrimaDominical 0.25 and a daily amount of 100, the Total of 250
                            ' exceeds 200, so EX19 = 200 and 50 goes to PGR1.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            LimiteExentoPrimaDominical = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (LimiteExentoPrimaDominical * .Item("19").Cap2) Then
                                .Item("EX19").Total = LimiteExentoPrimaDominical * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - (LimiteExentoPrimaDominical * .Item("19").Cap2))
                                .Item("19").Exento = LimiteExentoPrimaDominical * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' At or below the ceiling the whole amount is exempt and PGR1 is
                                ' not touched.
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr returns the position of the trimmed worker value inside the
                            ' parameter list, and any nonzero position counts as a match, so this
                            ' is a substring search rather than an exact comparison. A match
                            ' clears Capturado and leaves the method without writing Total, Exento
                            ' or EX19.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker with DOMINGO in either rest-day field is excluded the same
                            ' way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same formula and split as the Cap2 path, with Cap1 as the unit
                            ' count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            LimiteExentoPrimaDominical = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (LimiteExentoPrimaDominical * .Item("19").Cap1) Then
                                .Item("EX19").Total = LimiteExentoPrimaDominical * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - (LimiteExentoPrimaDominical * .Item("19").Cap1))
                                .Item("19").Exento = LimiteExentoPrimaDominical * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional vacation concept 20A, then publishes its day count in DVAC. When
    ''' concept 21 has nothing of its own, the day count also goes into 21's Cap1 so the premium
    ''' step can price it. The path taken depends on whether 20A is captured and on whether
    ''' ClaveFiniquito is "F09".
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' Captured: a nonzero Cap1 is a day count priced at SueldoDiario; otherwise
                    ' Cap2 is the amount itself. The result is fully taxed and added to PGR1.
                    If .Item("20A").Capturado Then
                        If (.Item("20A").Cap1 <> 0) Then
                            .Item("20A").Total = (.Item("20A").Cap1) * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = (.Item("20A").Cap2)
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' Both computed paths first clear concept 21's Cap1 and Capturado. That
                        ' lets the block after them fill 21 from 20A's day count, unless 21 has a
                        ' Cap3 value.
                        If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            Dim InicioAniv_VacPagadas As Double = 0

                            ' The counted window starts at the date fnUltimoAniversario returns
                            ' for FechaIngreso. When FechaBaja falls before that date, one year is
                            ' taken off, so the window never starts after the leave date.
                            Dim InicioRelLab_AnivAct As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < InicioRelLab_AnivAct Then
                                InicioRelLab_AnivAct = DateAdd(DateInterval.Year, -1, InicioRelLab_AnivAct)
                            End If


                            ' Inclusive day count: the same start and leave date give 1. The week
                            ' arguments have no effect on a day interval.
                            Dim DiasLaboradosAnivAct As Integer = DateDiff(DateInterval.Day, InicioRelLab_AnivAct, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1

                            ' Days owed = PrestacionVacaciones / 365 * days in the window, kept
                            ' fractional. With an entitlement of 12 days and 146 days counted, 12
                            ' / 365 * 146 = 4.8 days, which at SueldoDiario 300 gives 1440.
                            Dim ProporVacAnualDeTrab As Double = mTRABAJADOR.PrestacionVacaciones / 365
                            Dim ProporVacAnualDeTrab_ToPagadas_ActualDiasTrabajados As Double

                            Dim Importe_Vacaciones_Proporcion As Double = 0
                            Dim Prima_VAC_Proporcion As Double = 0

                            ' InicioAniv_VacPagadas is 0 on this path, so the sum starts from
                            ' zero.
                            ProporVacAnualDeTrab_ToPagadas_ActualDiasTrabajados = InicioAniv_VacPagadas
                            ProporVacAnualDeTrab_ToPagadas_ActualDiasTrabajados += ProporVacAnualDeTrab * DiasLaboradosAnivAct
                            Importe_Vacaciones_Proporcion = ProporVacAnualDeTrab_ToPagadas_ActualDiasTrabajados * mTRABAJADOR.SueldoDiario
                            Prima_VAC_Proporcion = (.Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100))

                            ' Cap1 keeps the fractional day count, and that is the value DVAC and
                            ' concept 21 receive below.
                            .Item("20A").Cap1 = ProporVacAnualDeTrab_ToPagadas_ActualDiasTrabajados
                            .Item("20A").Total = Importe_Vacaciones_Proporcion
                            ' The whole amount is taxed and added to PGR1.
                            .Item("PGR1").Total += Importe_Vacaciones_Proporcion
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento



                        ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False

                            ' Whole years of service from hire to leave, with a minimum of 1.
                            ' The quotient is truncated to whole years. 1000 days is 2.74 years and
                            ' becomes 2.
                            Dim DiasLaboradosAniv As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
                            DiasLaboradosAniv = DiasLaboradosAniv \ 365
                            DiasLaboradosAniv = Convert.ToInt32(Decimal.Truncate(DiasLaboradosAniv))
                            DiasLaboradosAniv = IIf(DiasLaboradosAniv <= 0, 1, DiasLaboradosAniv)
                            Dim AnivActual As Integer = DiasLaboradosAniv

                            Dim InicioAniv_VacPagadas As Double = 0


                            ' Factors come from FactoresDiferentes for the company, the fixed
                            ' arguments "SAE" and "SA", and the year count. VACACIONES_DIF of the
                            ' first row gives the day count, and DBNull reads as 0. A Nothing
                            ' table leaves 0, while a table with no rows makes Rows(0) throw,
                            ' which ends in the handler below.
                            Dim DtFactoresActual As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnivActual)
                            If DtFactoresActual IsNot Nothing Then
                                Dim FactoresActual As DataRow = DtFactoresActual.Rows(0)

                                InicioAniv_VacPagadas = IIf(Not IsDBNull(FactoresActual("VACACIONES_DIF")), FactoresActual("VACACIONES_DIF"), 0)

                            End If

                            ' On this path the days come straight from the factor table rather
                            ' than from days worked. The fully taxed amount is not added to PGR1,
                            ' as it is on the other two paths.
                            .Item("20A").Cap1 = InicioAniv_VacPagadas

                            .Item("20A").Total = InicioAniv_VacPagadas * mTRABAJADOR.SueldoDiario

                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If

                    ' DVAC receives 20A's Cap1 after every path. On the captured path Cap1 may be
                    ' 0 when only Cap2 was given, and then DVAC becomes 0.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 is filled only when its Cap3 and Cap1 are both 0 and it is not
                    ' captured. Marking it captured makes p_21_PRIMA_VACACIONAL_FIN_ take its
                    ' captured route, so this method must run before that one, as it does in
                    ' ProcesarCalculoFiniquito.
                    If (mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
                        If (mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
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
    ''' Pays concept 20B, the balance of pending vacation days, priced at SueldoDiario and fully
    ''' taxed. The day count comes from the captured Cap1, or from the worker's row in
    ''' gdtVACACIONESSALDOS when the settlement has PagaVac "SI".
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' These counters are Integer and stay 0 unless filled, so with no balance row, or with
        ' PagaVac other than "SI", 20B ends with a Total of 0. A captured fractional Cap1 is
        ' rounded on assignment with halves going to even: 4.5 becomes 4 and 5.5 becomes 6.
        Dim VacacionesDisponibles As Integer = 0
        Dim DiasCorrespondientes As Integer = 0
        Dim DiasDuracion As Integer = 0


        With mFINIQUITO
            With mTRABAJADOR
                With mCONCEPTOS
                    Try
                        If .Item("20B").Capturado Then
                            VacacionesDisponibles = .Item("20B").Cap1
                        Else


                            ' Without a capture, the balance is looked up only when PagaVac is
                            ' exactly "SI".
                            If mFINIQUITO.PagaVac = "SI" Then

                                ' Only the first row whose CLAVE_TRABAJADOR matches is used; it
                                ' supplies the SALDO, PRESTACION and DURACION values.
                                Dim dtSaldosVac As DataRow() = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                                If dtSaldosVac.Length > 0 Then
                                    VacacionesDisponibles = dtSaldosVac(0).Item("SALDO")
                                    DiasCorrespondientes = dtSaldosVac(0).Item("PRESTACION")
                                    DiasDuracion = dtSaldosVac(0).Item("DURACION")
                                    .Item("20B").Cap1 = VacacionesDisponibles
                                    .Item("20B").Cap2 = DiasCorrespondientes
                                    .Item("20B").Cap3 = DiasDuracion



                                End If
                            End If

                        End If
                        ' These assignments run on every path. On the captured path Cap2 and Cap3
                        ' are therefore reset to 0, and Cap1 holds the rounded day count.
                        .Item("20B").Cap1 = VacacionesDisponibles
                        .Item("20B").Cap2 = DiasCorrespondientes
                        .Item("20B").Cap3 = DiasDuracion
                        ' Total = days * SueldoDiario, so 7 days at 300 give 2100. All of it is
                        ' taxed, and unlike 20A it is not added to PGR1.
                        .Item("20B").Total = VacacionesDisponibles * mTRABAJADOR.SueldoDiario
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total
                    Catch ex As Exception
                        MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Chooses between the two vacation-premium routines: the captured one when concept 21 is
    ''' captured or has a Cap3 value, otherwise the proportional one. p_20A_VacacionesProporcion,
    ''' run just before in ProcesarCalculoFiniquito, may have marked 21 captured with its day count.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                      mPERIODO As CLS_PERIODO,
                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30, the proportional year-end amount, and splits it against an annual
    ''' exempt ceiling reduced by what EX30 has already accumulated in the year. The amount is not
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                Dim InicioRelLab_Aniv As DateTime
                With mCONCEPTOS
                    ' Captured: Cap1, or failing that Cap2, is taken as the amount itself, not as
                    ' a day count; with both zero the Total is 0.
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else

                        If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then

                            ' The start is January 1 of the year of the leave date. "01/01" reads
                            ' the same whatever the culture's day/month order.
                            InicioRelLab_Aniv = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            ' A hire date on or after January 1 moves the start to the hire date,
                            ' so only days employed in the leave year count.
                            If mFINIQUITO.FechaIngreso >= InicioRelLab_Aniv Then
                                InicioRelLab_Aniv = mFINIQUITO.FechaIngreso
                            End If

                            ' Each absence row of type F, P, X or S dated inside the window
                            ' removes one day; a Nothing table removes none.
                            Dim ausentismos As DataTable = mTRABAJADOR.GetAusentismos
                            Dim DiasAusentesNoPagar As Integer = 0
                            If ausentismos IsNot Nothing Then
                                ' The filter bounds the row dates by the window, with both ends
                                ' included and the dates written month first between # signs.
                                Dim condiciones_select As String = "(fecha_ausentismo>=#" & Format(InicioRelLab_Aniv, "MM/dd/yyyy") & "#) AND " _
                                    & "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " _
                                    & "(tipo_ausentismo IN ('F','P','X','S'))"

                                DiasAusentesNoPagar = ausentismos.Select(condiciones_select).Length
                            End If

                            ' Inclusive day count minus unpaid absences. From January 1 to June 30
                            ' of a non-leap year, DateDiff gives 180; adding 1 gives 181, and 3
                            ' absences leave 178.
                            Dim DiasLaboradosAniv As Integer = DateDiff(DateInterval.Day, InicioRelLab_Aniv, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1 - DiasAusentesNoPagar


                            ' Days = PrestacionAguinaldo / 365 * counted days, and the amount
                            ' prices them at SueldoDiario: 15 / 365 * 178 = 7.315 days, which at
                            ' 300 gives 2194.52.
                            Dim AguinaldoProporcionAnual As Double = mTRABAJADOR.PrestacionAguinaldo
                            AguinaldoProporcionAnual = AguinaldoProporcionAnual / 365
                            Dim DiasLaboradosAnivReal As Integer = DiasLaboradosAniv
                            Dim PROPOR_AGUI As Double = AguinaldoProporcionAnual * DiasLaboradosAnivReal
                            Dim AguinaldoProporcionTrab As Double = PROPOR_AGUI * mTRABAJADOR.SueldoDiario
                            ' Cap1 keeps the fractional day count and Total keeps the amount.
                            .Item("30").Cap1 = AguinaldoProporcionAnual * DiasLaboradosAnivReal
                            .Item("30").Total = AguinaldoProporcionTrab

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                            ' F09 path: the whole years of service, at least 1, are found as in
                            ' the vacation method and select a row of FactoresDiferentes, whose
                            ' AGUINALDO_DIF column gives the days.
                            Dim DiasLaboradosAniv As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
                            DiasLaboradosAniv = DiasLaboradosAniv \ 365
                            DiasLaboradosAniv = Convert.ToInt32(Decimal.Truncate(DiasLaboradosAniv))
                            DiasLaboradosAniv = IIf(DiasLaboradosAniv <= 0, 1, DiasLaboradosAniv)
                            Dim AnivActual As Integer = DiasLaboradosAniv
                            Dim PROPOR_AGUI As Integer = 0
                            Dim DtFactoresActual As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnivActual)
                            If DtFactoresActual IsNot Nothing Then
                                Dim FactoresActual As DataRow = DtFactoresActual.Rows(0)

                                ' PROPOR_AGUI is Integer, so a fractional factor is rounded to a
                                ' whole day, with halves going to even, before it is priced.
                                PROPOR_AGUI = IIf(Not IsDBNull(FactoresActual("AGUINALDO_DIF")), FactoresActual("AGUINALDO_DIF"), 0)

                            End If

                            ' Cap1 holds the whole-day factor, and Total prices it at
                            ' SueldoDiario.
                            .Item("30").Cap1 = PROPOR_AGUI
                            .Item("30").Total = PROPOR_AGUI * mTRABAJADOR.SueldoDiario
                        End If


                    End If

                    ' The yearly exempt ceiling is 30 daily amounts, less the AcumuladoAnual of
                    ' EX30 in mANUALES, floored at 0.
                    Dim UMA_Aguinaldo_Exento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)


                    UMA_Aguinaldo_Exento -= mANUALES.Item("EX30").AcumuladoAnual

                    UMA_Aguinaldo_Exento = IIf(UMA_Aguinaldo_Exento < 0, 0, UMA_Aguinaldo_Exento)
                    ' With a daily amount of 100 the ceiling is 3000, and after 1000 already
                    ' exempt it is 2000, so a Total of 2194.52 gives Exento 2000 and Gravado
                    ' 194.52. A Total within the ceiling is all exempt, and a used-up ceiling
                    ' leaves everything taxed.
                    If .Item("30").Total > (UMA_Aguinaldo_Exento) And UMA_Aguinaldo_Exento > 0 Then
                        .Item("EX30").Total = UMA_Aguinaldo_Exento
                        .Item("30").Exento = UMA_Aguinaldo_Exento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= (UMA_Aguinaldo_Exento) And UMA_Aguinaldo_Exento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf UMA_Aguinaldo_Exento = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 32 as a day count and an amount. It sets no Exento or Gravado.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' Captured with ClaveFiniquito other than "F05": a nonzero Cap1 is a day count
                ' priced at SueldoDiario, otherwise Cap2 and then Cap3 are amounts. With all three
                ' zero the Total is 0.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are converted at 30 days each: 3 months give 90 days, which at
                        ' SueldoDiario 400 give a Total of 36000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * .Cap3)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32A, fully taxed, from a year count and the worker's Antiguedad. A computed
    ''' value is set only when ClaveFiniquito is "F03" or the worker's Antiguedad is 15 or more.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim UMA_SMG As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Ind20Dias_Anios As Double
            ' Captured: Cap1 is the year count and Cap2 the amount, but the recomputation below
            ' can still overwrite both.
            If (mCONCEPTOS.Item("32A").Capturado) Then
                Ind20Dias_Anios = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Years of service = AntiguedadDias / 365. The value is rounded up to the next
                ' whole year when the fraction is at least 0.49 and otherwise left fractional:
                ' 1000 days give 2.74, which becomes 3, while 900 days stay at 2.466.
                Ind20Dias_Anios = mFINIQUITO.AntiguedadDias
                Ind20Dias_Anios = Ind20Dias_Anios / 365
                If (Ind20Dias_Anios - (Convert.ToDouble(Decimal.Truncate(Ind20Dias_Anios)))) >= 0.49 Then
                    Ind20Dias_Anios = Decimal.Truncate(Ind20Dias_Anios) + 1
                Else
                    Ind20Dias_Anios = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' With a positive year count, either ClaveFiniquito "F03" or an Antiguedad of 15 or
            ' more sets Cap1 = years * Antiguedad * 365 and prices it at SueldoDiario. Both tests
            ' write the same result, so meeting both changes nothing. Two years and an Antiguedad
            ' of 2 give Cap1 = 1460.
            If Ind20Dias_Anios > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = (Ind20Dias_Anios * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = (Ind20Dias_Anios * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is always 0 here, so the whole Total, computed or captured, is taxed.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 32B takes Cap1 as its amount; otherwise the Total is left as it was. No
    ''' exempt split is made.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes concept 33 with the daily rate capped at twice UMA_SMG. UMA_SMG is UMA_Diario when
    ''' AplicaUma is "SI" and SalarioMinimoDf otherwise.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim UMA_SMG As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AntiguedadCalculada As Double
            If mCONCEPTOS.Item("33").Capturado Then
                ' A captured Cap1 is a day count priced at the lesser of SueldoDiario and twice
                ' UMA_SMG. With UMA_SMG 100, SueldoDiario 350 and Cap1 12, the rate is 200 and the
                ' Total 2400. Otherwise Cap2 is the amount, or the Total is 0.
                If (mCONCEPTOS.Item("33").Cap1 <> 0) Then

                    If (mTRABAJADOR.SueldoDiario > (UMA_SMG * 2)) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (UMA_SMG * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else
                ' For "F03", the settlement's Antiguedad is rounded to whole years with the same
                ' 0.49 threshold as 32A, but here a smaller fraction rounds down: 4.6 becomes 5
                ' and 4.3 becomes 4.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    AntiguedadCalculada = mFINIQUITO.Antiguedad
                    If (AntiguedadCalculada - (Convert.ToDouble(Decimal.Truncate(AntiguedadCalculada)))) >= 0.49 Then
                        AntiguedadCalculada = Decimal.Truncate(AntiguedadCalculada) + 1
                    Else
                        AntiguedadCalculada = Decimal.Truncate(AntiguedadCalculada)
                    End If
                    ' Total = capped daily rate * PrimaAntiguedad * years, with Cap1 recording
                    ' PrimaAntiguedad. A rate of 200, PrimaAntiguedad 12 and 5 years give 12000.
                    If (mTRABAJADOR.SueldoDiario > (UMA_SMG * 2)) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((UMA_SMG * 2) * (mFINIQUITO.PrimaAntiguedad) * (AntiguedadCalculada))
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mTRABAJADOR.SueldoDiario) * (mFINIQUITO.PrimaAntiguedad) * (AntiguedadCalculada))
                    End If
                End If

                ' The same computation runs for a worker whose Antiguedad is 15 or more. The test
                ' reads the worker's Antiguedad, while the years come from the settlement's. When
                ' neither condition holds, 33 keeps its earlier values, and no Exento or Gravado
                ' is set in any case.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    AntiguedadCalculada = mFINIQUITO.Antiguedad
                    If (AntiguedadCalculada - (Convert.ToDouble(Decimal.Truncate(AntiguedadCalculada)))) >= 0.49 Then
                        AntiguedadCalculada = Decimal.Truncate(AntiguedadCalculada) + 1
                    Else
                        AntiguedadCalculada = Decimal.Truncate(AntiguedadCalculada)
                    End If
                    If (mTRABAJADOR.SueldoDiario > (UMA_SMG * 2)) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((UMA_SMG * 2) * (mFINIQUITO.PrimaAntiguedad) * (AntiguedadCalculada))
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mTRABAJADOR.SueldoDiario) * (mFINIQUITO.PrimaAntiguedad) * (AntiguedadCalculada))
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Finishes concept 40B as a fully taxed amount and adds it to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                            mSALDOS As CLS_SALDOS_COLLECTION,
                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' A captured Cap1 replaces the Total; otherwise whatever Total 40B already holds
                ' is kept and still added to PGR1.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1

                End If

                ' In ProcesarCalculoFiniquito, p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after this
                ' step and may write 40B again, so the PGR1 amount added here is the value 40B
                ' holds at this point.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finishes concept 41A as a fully taxed amount; a captured value is also copied into 53E.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                            mSALDOS As CLS_SALDOS_COLLECTION,
                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    ' A nonzero Cap2 takes precedence over Cap1.
                    If (.Item("41A").Cap2 <> 0) Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                ' The Total is added to PGR1 even when 41A is not captured, so a value left
                ' earlier in the run counts too.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is a day count priced at SueldoDiario, and the same amount is written into
    ''' 40B as fully taxed. Only 41C's Total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                        mSALDOS As CLS_SALDOS_COLLECTION,
                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 44 as a fully exempt amount and writes that amount into EX44. EX44 is
    ''' assigned here but added to in p_44A_LiquidacionFondoAhorroEmpresa, so calling this method
    ''' after that one would drop the 44A share.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' Captured: the first nonzero of Cap1, Cap2 and Cap3 is the amount, all of it
                    ' exempt.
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
                    ' Otherwise the amount is the saldo of 54, when present, plus the current
                    ' Total of concept 42. A saldo of 5000 and a 42 of 250 give 5250, all exempt.
                    ' Without a 54 saldo, the 42 amount is added onto whatever 44 already held.
                    If mSALDOS.Item("54") IsNot Nothing Then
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
    ''' Follows the same scheme as p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using the
    ''' saldo of 54A and adding concept 42's Total again. Its exempt amount is added to EX44 rather
    ''' than replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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

    ''' <summary>
    ''' Computes concept 45 from a paid-day count and a rate that depends on the worker type. The
    ''' amount and its exempt split are recorded under concept 49, with EX49 as the exempt part.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                     mPERIODO As CLS_PERIODO,
                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                     mSALDOS As CLS_SALDOS_COLLECTION,
                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        Dim DiasPagarVales As Integer

                        ' The day count is DVIG when only DVIG is set, DNOM when only DNOM is set,
                        ' and DNOM when both are; with both zero it stays 0. SEPD and DPEND are
                        ' then added, and assigning to Integer rounds any fraction.
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            DiasPagarVales = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            DiasPagarVales = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then

                            DiasPagarVales = .Item("DNOM").Total
                        End If


                        DiasPagarVales = DiasPagarVales + .Item("SEPD").Total + .Item("DPEND").Total

                        ' The ceiling is 30 daily amounts prorated per day, which equals one daily
                        ' amount per paid day: 100 * 30 / 30 * 15 = 1500 for 15 days.
                        Dim ValeDespensa_Lim_Exe As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                        ValeDespensa_Lim_Exe = (ValeDespensa_Lim_Exe / 30) * DiasPagarVales


                        Dim Importe_Vales_Periodo As Double = 0
                        ' Total is reset before either branch, so no earlier value survives.
                        .Item("45").Total = Importe_Vales_Periodo

                        ' Captured: Cap1 is the amount and is exempt in full, without being
                        ' compared to the ceiling.
                        If .Item("45").Capturado Then
                            Importe_Vales_Periodo = .Item("45").Cap1
                            .Item("45").Total = Importe_Vales_Periodo
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = Importe_Vales_Periodo
                            .Item("49").Exento = Importe_Vales_Periodo
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else

                            Dim pVales As Double
                            ' The rate is ValesDespensaSp for a TipoTrabajador starting with "S"
                            ' and ValesDespensaCp otherwise. Amount = SueldoDiario * days * rate,
                            ' so 400 * 15 * 0.1 = 600; that fits a 1500 ceiling, so all 600 is
                            ' exempt.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                pVales = gPARAMS02.ValesDespensaSp
                            Else
                                pVales = gPARAMS02.ValesDespensaCp
                            End If


                            Importe_Vales_Periodo = mTRABAJADOR.SueldoDiario * DiasPagarVales * pVales
                            .Item("45").Total = Importe_Vales_Periodo

                            Dim Vales_Exentos_Calc_Actual As Double = IIf(.Item("45").Total <= ValeDespensa_Lim_Exe, .Item("45").Total, ValeDespensa_Lim_Exe)
                            ' The split is recorded on 49 only: 45 gets no Exento or Gravado, and
                            ' nothing here goes to PGR1. d_53_VALES_DESPENSA_FIN later reads 45's
                            ' Total.
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = Vales_Exentos_Calc_Actual
                            .Item("49").Exento = Vales_Exentos_Calc_Actual
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A, which is fully taxed and added to PGR1. The amount is a captured
    ''' amount, or a captured monthly amount prorated by paid days for two company and branch
    ''' combinations and capped at 30 daily amounts.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            .Item("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()
                            ' The number of days in the month of FechaInicial, 28 to 31, used as
                            ' the divisor for categories other than "C".
                            Dim Total_dias_mes_pago As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim DiasPagarVales As Double
                            Dim DiasPagarVAcumulados As Double
                            ' Paid days = DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. In
                            ' ProcesarCalculoFiniquito, DVAC by now holds the proportional
                            ' vacation days from p_20A_VacacionesProporcion.
                            DiasPagarVales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            DiasPagarVales = DiasPagarVales - .Item("DAUS").Total
                            DiasPagarVales = DiasPagarVales + .Item("DIASO").Total


                            DiasPagarVAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            DiasPagarVAcumulados = DiasPagarVAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
                            DiasPagarVAcumulados = DiasPagarVAcumulados + mANUALES.Item("DIASO").AcumuladoMensual

                            Dim limite_exento45A As Double
                            ' The cap is 30 daily amounts rounded to a whole number: 103.74 * 30 =
                            ' 3112.2 becomes 3112.
                            limite_exento45A = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            limite_exento45A = Math.Round(limite_exento45A, 0)
                            ' Only a captured 45A produces an amount. A nonzero Cap2 is taken as
                            ' it is, with no cap.
                            If .Item("45A").Capturado Then
                                If (.Item("45A").Cap2 <> 0) Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    ' Cap1 is a monthly amount, prorated only for company "005"
                                    ' with branch "005" or "012" in a month-end period. Category
                                    ' "C" divides by 30 and other categories by the month's days,
                                    ' so Cap1 3000 in a 31-day month with 20 paid days gives 3000
                                    ' / 31 * 20 = 1935.48. Any other worker keeps the 0 set above.
                                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasPagarVales
                                        Else
                                            .Item("45A").Total = (.Item("45A").Cap1 / Total_dias_mes_pago) * DiasPagarVales
                                        End If
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasPagarVales
                                        Else
                                            .Item("45A").Total = (.Item("45A").Cap1 / Total_dias_mes_pago) * DiasPagarVales
                                        End If
                                    End If

                                    ' The prorated amount is capped at the rounded ceiling.
                                    If (.Item("45A").Total > limite_exento45A) Then
                                        .Item("45A").Total = limite_exento45A
                                    End If
                                End If
                            End If

                            ' Exento is 0, so the whole Total, including 0 for an uncaptured 45A,
                            ' is added to PGR1.
                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 49Y from the first nonzero captured Cap, or else from the saldo of 64 when
    ''' that saldo exists. No exempt split is made, and without a saldo the Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z receives a value only when captured: the first nonzero of Cap1 to Cap3, or 0.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Tax step for the settlement: it delegates to CalculaISRFiniquitoIncisoC with the
    ''' AplicaPagoSubs flag, which the caller takes from the settlement record. Being Overridable
    ''' lets a derived class change the method used.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 53 mirrors concept 45's Total, with a negative value replaced by 0, unless 53 is
    ''' captured, in which case Cap1 is used. It must therefore run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 54B is a captured amount, or else the saldos of 54 and 54A plus twice concept 42's
    ''' Total, less what 54B has already accumulated this year. Saldos of 5000 and 5000, a 42 of 250
    ''' and 2000 accumulated give 8500. Without a 54 saldo, the Total is left as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FondoAhorro_Ac_Anual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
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
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - FondoAhorro_Ac_Anual
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 58 from a captured Cap1 or, for a worker with nonzero DVIG, from
    ''' CuotaSindicalMonto or a share of SueldoDiario, depending on category, company and branch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mANUALES
                With mCONCEPTOS
                    Dim cuotaSindicalExentaI As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The Total is reset first, so any case not matched below ends at 0.
                    .Item("58").Total = 0
                    If .Item("58").Capturado Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        If .Item("DVIG").Total <> 0 Then
                            ' And binds tighter than Or, so the flat CuotaSindicalMonto applies in
                            ' two cases. The first is category "S" with a nonzero parameter at a
                            ' company outside the listed ones. The second is any worker of company
                            ' "005" outside branch "005", whatever the category or parameter.
                            If (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") Or ((mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005"))) Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            Else
                                ' For the remaining category "S" workers, company "003" pays 3% of
                                ' SueldoDiario per DNOM day, so 400 * 0.03 * 7 = 84. Company
                                ' "009", when DNOM is positive, pays twice CuotaSindicalMonto less
                                ' the AcumuladoMensual of 58A.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                        .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                                    End If
                                    If (mTRABAJADOR.ClaveCompania.Trim = "009") And .Item("DNOM").Total > 0 Then
                                        .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                                    End If
                                End If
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
    ''' Applies to companies "009" or "012", category "S" and at least one DNOM day. Concept 58A is
    ''' then the captured Cap1, or the amount still needed to bring 58A's AcumuladoMensual up to 69,
    ''' so an accumulation of 40 gives 29. Once the accumulation reaches 69, the Total is not
    ''' written.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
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
    ''' Follows the same scheme as the method above for concept 58B, with a monthly target of 5: an
    ''' accumulation of 2 leaves 3 to deduct.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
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
    ''' Concept 66 applies only when concept 56 has a Total, and is 0 otherwise.
    ''' ProcesarCalculoFiniquito calls it only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                      mPERIODO As CLS_PERIODO,
                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mANUALES
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' Captured: the first nonzero Cap is used; with all three zero, the
                            ' final branch still reads Cap1, which gives 0.
                            If (.Item("66").Cap1 <> 0) Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf (.Item("66").Cap2 <> 0) Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf (.Item("66").Cap3 <> 0) Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Uncaptured: the deduction tops up the bimonthly accumulation to
                            ' PolizaSeguroInfonavit. With 15 as the parameter and 10 accumulated
                            ' it deducts 5, and once the accumulation reaches the parameter it
                            ' deducts 0.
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 99 takes the captured Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("99").Capturado Then
                    mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim FechaIniAusentismo, FechaFinAusentismo As DateTime
                        Dim dtAusen As DataTable
                        Dim condiciones_select As String
                        Dim dias As Integer = 0

                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            ' The window runs from FechaCorteInicial to FechaCorteFinal when
                            ' TipoCorteIncapacidades is "A", and over the period's own dates
                            ' otherwise.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaIniAusentismo = mPERIODO.FechaCorteInicial
                                FechaFinAusentismo = mPERIODO.FechaCorteFinal
                            Else
                                FechaIniAusentismo = mPERIODO.FechaInicial
                                FechaFinAusentismo = mPERIODO.FechaFinal
                            End If

                            ' A last movement inside the window moves its start to that date. For
                            ' a window from the 1st to the 15th and a movement on the 10th, only
                            ' rows from the 10th to the 15th count.
                            If (mTRABAJADOR.FechaUltimoMov >= FechaIniAusentismo And mTRABAJADOR.FechaUltimoMov <= FechaFinAusentismo) Then
                                FechaIniAusentismo = mTRABAJADOR.FechaUltimoMov
                            End If


                            dtAusen = mTRABAJADOR.GetAusentismos

                            If dtAusen IsNot Nothing Then
                                condiciones_select = "(fecha_ausentismo>=#" & Format(FechaIniAusentismo, "MM/dd/yyyy") & "#) AND " _
                                  & "(fecha_ausentismo<=#" & Format(FechaFinAusentismo, "MM/dd/yyyy") & "#) AND " _
                                  & "(tipo_ausentismo IN ('I'))"

                                ' Each matching row counts as one day; a Nothing table gives 0.
                                dias = dtAusen.Select(condiciones_select).Length
                            End If

                            .Item("DINCAP").Total = dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASF from the worker's rows in gdtFALTAS; a captured Cap1 replaces the count. When
    ''' PagoVigencia is anything but "NO", the concept is not written at all.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CALCULA EL NUMERO TOTAL DE FALTAS
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dias As Integer = 0
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If (gPARAMS02.PagoVigencia = "NO") Then
                                Dim select_condiciones As String
                                Dim FechaIni, FechaFin As DateTime

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = mPERIODO.FechaCorteFinal
                                Else
                                    FechaIni = mPERIODO.FechaInicial
                                    FechaFin = mPERIODO.FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches every row of gdtFALTAS whose cve146 equals
                                ' the trimmed worker key, and each row counts as one day.
                                select_condiciones = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                dias = gdtFALTAS.Select(select_condiciones).Length
                                ' For ClaveTipoNomina "1" the count is capped at 6, so 8 rows give
                                ' 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                                    dias = 6
                                End If
                                .Item("DIASF").Cap1 = dias
                                .Item("DIASF").Total = dias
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
    ''' Sets DVIG from a captured Cap1, or from DiasTrabajados less DVAC, and never lets it go below
    ''' 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mPERIODO
                Try
                    With mCONCEPTOS
                        ' A nonzero Cap1 counts as a capture even when Capturado is False.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
                                ' The count is limited to 15 less DVAC when PagoConfianza is on,
                                ' TipoTrabajador is not "SA", the period is month-end with at
                                ' least 15 days, and more than 15 days were worked. With 16 days
                                ' worked and 2 in DVAC, DVIG is 13.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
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

                        ' The floor at 0 also covers a DVAC larger than the days worked.
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If
                    End With
                Catch ex As Exception
                    MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts the absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates
    ''' into DAUS, then subtracts them from DVIG without going below 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dias As Integer
                    With mPERIODO
                        ' Takes the month before FechaCorteFinal; a January cut-off gives 0, which
                        ' wraps to December of the previous year.
                        Dim mMes_Anterior As Integer = (.FechaCorteFinal.Month.ToString) - 1
                        Dim mYear_Anterior As Integer = .FechaCorteFinal.Year.ToString
                        If mMes_Anterior <= 0 Then
                            mMes_Anterior = 12
                            mYear_Anterior = mYear_Anterior - 1
                        End If
                        Dim Ausentismo_FI As Date = CDate("23/" & mMes_Anterior & "/" & mYear_Anterior)
                        Dim Ausentismo_FF As Date = CDate("22/" & .FechaCorteFinal.Month.ToString() & "/" & .FechaCorteFinal.Year.ToString())
                        Dim dtAusen As DataTable = mTRABAJADOR.GetAusentismos
                        Dim condiciones_select As String

                        If dtAusen IsNot Nothing Then
                            condiciones_select = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " _
                                & "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " _
                                & "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                            ' Each row is one day; with a Nothing table the count keeps its
                            ' Integer default of 0.
                            dias = dtAusen.Select(condiciones_select).Length
                        End If
                    End With

                    .Item("DAUS").Total = 0
                    .Item("DAUS").Total = dias
                    ' DVIG must be set before this runs. The subtraction is not undone, so running
                    ' the method twice would subtract the absences twice. DVIG 15 with 3 absences
                    ' gives 12.
                    .Item("DVIG").Total -= .Item("DAUS").Total
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net amount to a whole number and books the difference in REDO, which is added to
    ''' DEDU so that PERC - DEDU equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' PERC - DEDU = 1234.56 gives TOTA 1235 and REDO = -0.44, and adding -0.44 to DEDU
                ' makes PERC - DEDU equal 1235. Math.Round without a mode rounds halves to even,
                ' so 1234.5 becomes 1234.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim Total_EntEnter As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Total_EntRedondeo As Double = .Item("TOTA").Total - Total_EntEnter
                Total_EntRedondeo = Math.Round(Total_EntRedondeo, 2)
                .Item("REDO").Total = Total_EntRedondeo
                .Item("TOTA").Total = Total_EntEnter
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calls EXENTOS_INDEMNIZACION_G_ and reports any exception under its own label.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the full settlement for one worker in a fixed order: day counters, perceptions,
    ''' perception totals, tax, deductions, provisions and final totals. Several concept methods
    ''' read totals left by earlier calls, so reordering these lines changes the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                    LiqPrestamos As Boolean)
        Try
            ' Day counters come first because later steps read them. p_45_ValesDespensa_FIN uses
            ' DVIG, DNOM, SEPD and DPEND; p_45A_ComplementoVales_FIN_ also uses DVAC, DAUS and
            ' DIASO; d_58_CUOTA_SINDICAL_FIN_ uses DVIG and DNOM. The first two calls resolve to
            ' the Overridable versions declared in this class.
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

            ' SEPD is computed only for "SEMANAL" periods whose TipoNomina is not "6"; otherwise
            ' SEPD keeps its existing value, which the voucher day counts still add.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6" Then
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

            ' Overtime runs after the salary concepts and adds its taxed shares to PGR1.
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
            ' The vacation concepts must stay in this order. p_20A_VacacionesProporcion replaces
            ' DVAC with its proportional days and may mark concept 21 captured, which
            ' p_21_PRIMA_VACACIONAL_FIN_ then reads to pick its routine.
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
            ' The year-end amount reads the annual accumulation of EX30 in mANUALES to size its
            ' exempt ceiling.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after concepts 32, 32A, 32B and 33 have their amounts.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ adds 40B to PGR1 before
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ may rewrite 40B.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 45 is computed before 45A and before d_53_VALES_DESPENSA_FIN copies its
            ' Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' These totals are taken before the tax step; PERC is computed again at the end, once
            ' deductions and provisions are in.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement record's AplicaPagoSubs flag is passed to the tax step.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Both d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ are skipped when DVIG is 0.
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

            ' Final totals: PERC, then DEDU, then CHEQ.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Steps that catch their own exceptions never reach this handler; any other exception
            ' ends the sequence at the failing call.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
