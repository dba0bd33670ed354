' Computes one worker's settlement payroll by filling the concepts in mCONCEPTOS, which are looked
' up by code and shared by every method here. ProcesarCalculoFiniquito fixes the order: day counts
' first, then perceptions, then perception totals, then taxes and deductions, then final totals.
' Many steps add into running concepts such as PGR1 (taxable), EXEN and the EX codes, so a step
' depends on earlier ones having run. Examples are overtime codes 17 and 18 taking their exempt
' share from what EX10 left, and 44A adding to the EX44 that 44 sets. Limits come from gPARAMS02
' (UMA, minimum wage, premium factors) and from global tables of balances, incapacities and
' absences.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement variant of CLS_WELDETEC_CV, driven by ProcesarCalculoFiniquito. Concepts are looked up
''' by code and each method writes Total and, where it applies, Exento, Gravado and the matching EX
''' code. Errors are shown in a message box and not rethrown.
''' </summary>
Public Class CLS_WELDETEC_CV_fin
    Inherits CLS_WELDETEC_CV
    ''' <summary>
    ''' Does no setup of its own; the base class's parameterless constructor still runs, as VB calls
    ''' it implicitly.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Works out overtime for codes 10 and 11 (charged by the hour) and 17 and 18 (charged by the
    ''' day). Each concept takes an amount either from hours or days in Cap1 or from a fixed amount
    ''' in Cap2. The exempt part is then split, and 10, 17 and 18 share one exempt limit in that
    ''' order. The taxable remainder is added to PGR1, and the exempt parts are added to EXEN at the
    ''' end.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Only 10, 11 and EX10 are reset here, so 17, 18, EX17 and EX18 keep whatever they
                ' held before when they are not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim Importe As Double
                Dim iTipoHEX As Integer
                ' Fewer than 9 hours in code 10 gives factor 1, and 9 or more gives 2, which
                ' doubles the exempt limit. For example, Cap1 = 6 gives 1 and Cap1 = 10 gives 2.
                ' The same factor is reused for 17 and 18.
                iTipoHEX = IIf(.Item("10").Cap1 < 9, 1, 2)


                If .Item("10").Capturado Then
                    ' The hourly rate is a daily wage over 8 hours, paid double. For example,
                    ' SueldoDiario 400 and Cap1 4 give 400/8*2*4 = 400. If both Cap1 and Cap2 are
                    ' nonzero, neither branch applies and Total stays at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The exempt limit is five daily units (UMA or the minimum wage, per the
                    ' concept's flag) times the hours factor. With a unit of 100 this is 500, or
                    ' 1000 when the factor is 2.
                    Importe = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iTipoHEX

                    ' A worker earning at most the minimum wage has the whole amount exempt.
                    ' Gravado is then 0 and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                    Else
                        ' Otherwise half the amount is exempt, up to the limit. For example, with
                        ' Importe 500, a Total of 800 gives 400 exempt and 400 to PGR1. A Total of
                        ' 1200 gives half as 600, which is over 500, so 500 is exempt and 700 goes
                        ' to PGR1.
                        If .Item("10").Total / 2 <= Importe Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        Else
                            .Item("EX10").Total = Importe
                            .Item("PGR1").Total += (.Item("10").Total - Importe)
                            .Item("10").Exento = Importe
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        End If
                    End If
                End If

                ' Triple-time hours are fully taxable: SueldoDiario/8*3 per hour. For example,
                ' 400/8*3*2 = 300, all of it added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = (.Item("11").Total - .Item("11").Exento)

                End If


                ' Code 17 is paid as daily wage times two per day in Cap1, or as the fixed amount
                ' in Cap2, under the same either-or rule as code 10.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The limit uses 17's own UMA flag but keeps the hours factor taken from code
                    ' 10.
                    Importe = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iTipoHEX

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                    Else
                        ' Half of 17 must fit in what EX10 left of the limit. For example, with
                        ' Importe 500, EX10 400 and Total 400, the sum 200+400 is 600, which is
                        ' over 500. So EX17 = 100 and PGR1 grows by 300.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= Importe Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        Else
                            .Item("EX17").Total = Importe - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = (Importe - .Item("EX10").Total)
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        End If
                    End If
                End If


                ' Code 18 follows the same rules as 17 but shares the limit with both EX10 and
                ' EX17.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Importe = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iTipoHEX

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                    Else
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Importe Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        Else
                            ' Math.Max keeps the remaining allowance at zero or above once 10 and
                            ' 17 have used it up. In that case the whole of 18 goes to PGR1.
                            .Item("EX18").Total = Math.Max(0, Importe - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = .Item("EX18").Total
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        End If
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

                ' EXEN is added to, not set, so it keeps what earlier steps in the run had put
                ' there.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            ' The message names the step that failed. Concepts written before the error keep their
            ' values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the Sunday premium for code 19: Sundays times daily wage times
    ''' gPARAMS02.PrimaDominical, with one daily unit per Sunday exempt. A Cap2 count is used as it
    ''' stands. A Cap1 count first goes through the exclusion checks, and any exclusion leaves the
    ''' method at once without setting EX19.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The concept is handled when either count is nonzero or it was marked as
                ' captured. With both counts at zero, neither inner branch changes anything.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                    Dim Exento As Double
                    If .Item("19").Cap2 <> 0 Then
                        ' For example, Cap2 2, wage 400 and a factor of 0.25 give 200. With a unit
                        ' of 100 the exempt limit is 200, so 200 is not over it and the whole
                        ' amount is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Above the limit, the exempt part is the unit times the Sundays and the
                        ' rest goes to PGR1. At or below it, everything is exempt and nothing goes
                        ' to PGR1.
                        If .Item("19").Total > Exento * .Item("19").Cap2 Then
                            .Item("EX19").Total = Exento * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (Exento * .Item("19").Cap2))
                            .Item("19").Exento = Exento * .Item("19").Cap2
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' Each exclusion list matches a whole code between commas, as in
                        ' p_19_PRIMA_DOMINICAL_. An excluded worker gets Capturado set to False and
                        ' Total left as it was.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose rest day is Sunday gets no premium. The comparison is
                        ' exact, so the stored text must be uppercase "DOMINGO" with no accents.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' The same formula and exempt split as the Cap2 branch, with Cap1 as the
                        ' count of Sundays.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > Exento * .Item("19").Cap1 Then
                            .Item("EX19").Total = Exento * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (Exento * .Item("19").Cap1))
                            .Item("19").Exento = Exento * .Item("19").Cap1
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works out proportional vacation pay for code 20A, all of it taxable and added to PGR1. A
    ''' captured concept takes Cap1 as an amount, or Cap2 as days times the wage. Otherwise the days
    ''' run from the last hire anniversary to the leaving date and are paid in proportion to the
    ''' yearly vacation entitlement.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = (.Item("20A").Total - .Item("20A").Exento)
                Else
                    Dim FechaIngresoReferencia As Date
                    ' The anniversary is measured against the current date, not the leaving date.
                    ' The next check steps it back a year when the leaving date comes first.
                    FechaIngresoReferencia = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    ' This check reads the leaving date from the worker, while the day count below
                    ' uses the settlement's leaving date.
                    If mTRABAJADOR.FechaBaja < FechaIngresoReferencia Then
                        FechaIngresoReferencia = DateAdd(DateInterval.Year, -1, FechaIngresoReferencia)
                    End If

                    Dim lDias As Integer
                    ' Both end dates are counted, hence the +1. For example, an anniversary on 1
                    ' March and a leave on 31 March give 31 days.
                    lDias = DateDiff(DateInterval.Day, FechaIngresoReferencia, mFINIQUITO.FechaBaja) + 1
                    Dim prestac, ImporteVacaciones As Double
                    ' The yearly entitlement in days is prorated by the days elapsed. For example,
                    ' 12/365*31 is about 1.019 days, which times a wage of 400 is about 407.67.
                    prestac = mTRABAJADOR.PrestacionVacaciones / 365 * lDias
                    ImporteVacaciones = prestac * mTRABAJADOR.SueldoDiario
                    Dim Vale, ImporteVale As Double
                    Vale = .Item("20A").Total
                    ImporteVale = Vale * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 stores the prorated days, so the settlement shows the days behind the
                    ' amount.
                    .Item("20A").Cap1 = prestac
                    .Item("20A").Total = ImporteVacaciones

                    .Item("PGR1").Total += ImporteVacaciones
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = (.Item("20A").Total - .Item("20A").Exento)
                End If
            Catch ex As Exception
                MessageBox.Show("CLS_WELDETEC_CV_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Pays out the outstanding vacation balance for code 20B as balance days times the daily wage,
    ''' all taxable. Unlike 20A, nothing is added to PGR1 here. The balance comes from Cap1 when
    ''' captured, or else from the first matching row of gdtVACACIONESSALDOS when PagaVac is "SI".
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim dRows() As DataRow
                Dim SaldoVacaciones As Double = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                If .Item("20B").Capturado Then
                    SaldoVacaciones = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Only the first matching row is read. With no row, or with PagaVac not
                        ' "SI", the balance stays 0 and so does Total.
                        dRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If dRows.Length > 0 Then
                            SaldoVacaciones = CDbl(dRows(0)("SALDO"))
                            Prestacion = CInt(dRows(0)("PRESTACION"))
                            Duracion = CInt(dRows(0)("DURACION"))
                            .Item("20B").Cap1 = SaldoVacaciones
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                ' The captures are rewritten every time. For a captured concept this keeps Cap1
                ' but clears Cap2 and Cap3 to 0.
                .Item("20B").Cap1 = SaldoVacaciones
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion
                .Item("20B").Total = SaldoVacaciones * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional year-end bonus. Days run from 1 January of the leaving date's year, or from
    ''' the hire date if later, to the leaving date, less absences and incapacities.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        ' A captured aguinaldo takes Cap1 or Cap2 as a fixed amount. Otherwise it is worked out
        ' below from the days in the year, and either way the exempt split at the end applies.
        Try
            With mCONCEPTOS
                Dim FechaInicio As Date
                Dim Dias As Integer
                Dim PrestacionDiaria, Importe, Exento As Double
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The year comes from the leaving date.
                    FechaInicio = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    ' Someone hired during the leaving year counts from the hire date instead of 1
                    ' January.
                    If mFINIQUITO.FechaIngreso >= FechaInicio Then
                        FechaInicio = mFINIQUITO.FechaIngreso
                    End If
                    Dim dtAusentismos As DataTable
                    Dim strFiltro As String
                    Dim Faltas As Integer = 0
                    Dim Incapacidades As Integer = 0
                    dtAusentismos = mTRABAJADOR.GetAusentismos()
                    ' Each absence row of type F, P, X or S in the range counts as one day.
                    ' DataTable filter dates inside # are written month first, as the filter
                    ' syntax expects.
                    If dtAusentismos IsNot Nothing Then
                        strFiltro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & _
                                    "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & _
                                    "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Faltas = dtAusentismos.Select(strFiltro).Length
                    End If
                    ' Incapacity rows for this worker in the range are counted the same way, with
                    ' their dates compared in day-month-year form.
                    If gdtINCAPACIDADES IsNot Nothing Then
                        strFiltro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "')" & _
                                    " and (fecha>='" & Format(FechaInicio, "dd/MM/yyyy") & _
                                    "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        Incapacidades = gdtINCAPACIDADES.Select(strFiltro).Length
                    End If
                    ' Both ends are counted, less absences and incapacities. For example, 1
                    ' January to 30 June in a non-leap year is 181 days, and 181 − 3 − 2 = 176.
                    Dim DiasTrabajados As Integer = CInt(DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1) - (Faltas + Incapacidades)
                    ' The yearly bonus entitlement in days, spread over 365. For example,
                    ' 15/365*176 is about 7.23 days, which times a wage of 400 is about 2893.
                    PrestacionDiaria = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dias = DiasTrabajados
                    Importe = PrestacionDiaria * Dias * mTRABAJADOR.SueldoDiario
                    .Item("30").Cap1 = PrestacionDiaria * Dias
                    .Item("30").Total = Importe
                End If

                ' The exempt limit is 30 daily units less the exemption already used this year,
                ' floored at 0. For example, a unit of 100 gives 3000, and after 500 already
                ' exempt, 2500 remains.
                Exento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                Exento -= mANUALES.Item("EX30").AcumuladoAnual
                Exento = IIf(Exento <= 0, 0, Exento)

                ' Since Exento is never negative after the floor, these three branches cover every
                ' case. The aguinaldo's taxable part is not added to PGR1 here.
                If .Item("30").Total > Exento And Exento > 0 Then
                    .Item("EX30").Total = Exento
                    .Item("30").Exento = Exento
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf .Item("30").Total <= Exento And Exento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf Exento = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out retirement gratuity for code 32. A captured concept takes Cap1 as days times the
    ''' wage, or Cap2 as an amount. Otherwise the settlement's amount, months or days are used, in
    ''' that order of priority, with a month counted as 30 days.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            If mCONCEPTOS("32").Capturado Then
                If mCONCEPTOS("32").Cap1 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("32").Cap2 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap2
                Else
                    mCONCEPTOS("32").Total = 0
                End If
            Else
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Cap1 is given the day count equal to the amount. For example, 12000 at a
                    ' wage of 400 gives 30 days.
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the indemnity for code 32A. It has the same shape and priority as code 32, drawing
    ''' on the settlement's seniority amount, months and days instead.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTOS("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the seniority premium for code 33, with the daily wage capped at twice the daily
    ''' unit. Which unit is used depends on AplicaUma being the text "SI", not on the Exento_UMA
    ''' flag the other concepts use.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            Dim Tope As Double
            Tope = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' For a captured concept, Cap1 is a day count paid at the capped wage. For
                    ' example, with a unit of 100 and a wage of 300, the cap is 200, so 10 days
                    ' pay 2000.
                    If mTRABAJADOR.SueldoDiario > Tope * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (Tope * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' Otherwise the pay is premium days per year times years of seniority times the
                ' capped wage. For example, 200*12*5 = 12000, and Cap1 records the 12 days per
                ' year.
                If mTRABAJADOR.SueldoDiario > Tope * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = ((Tope * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the settlement payout of the worker's savings fund for code 44. The whole amount
    ''' is exempt, and EX44 is set, not added to. p_44A_LiquidacionFondoAhorroEmpresa then adds to
    ''' EX44, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    ' The first nonzero capture wins, and with none the payout is 0.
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
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' The amount is the saved balance under code 54, when there is one, plus this
                    ' run's contribution in code 42. Because += is used, a missing balance leaves
                    ' whatever Total held before, with 42 added to it.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the company side of the savings fund for code 44A from balance 54A. It also adds
    ''' this run's code 42, and it adds its exempt amount to the EX44 set by
    ''' p_44_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS("44A")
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
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out grocery vouchers for code 45 as a daily share of the monthly voucher amount times
    ''' the days counted from DVIG, DVAC and DPEND. The exempt part is capped per month at 30 daily
    ''' units and recorded in EX49.
    ''' </summary>
    Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         , ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DiasNoTrabajados As Double
                DiasNoTrabajados = .Item("DVIG").Total _
                                    + .Item("DVAC").Total _
                                    + .Item("DPEND").Total

                Dim Exento As Double
                ' The monthly limit is rounded to whole units. For example, a unit of 103.74 gives
                ' 3112.2, which rounds to 3112.
                Exento = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                Exento = Math.Round(Exento, 0)
                Dim iMonto As Double
                Dim dblValeMensual As Double
                Dim DiasMes As Double
                Dim VSDiario As Double
                If .Item("45").Capturado Then
                    VSDiario = .Item("45").Cap1

                Else
                    ' Category "S" uses one monthly voucher amount from the parameters and every
                    ' other category uses the other. A zero amount leaves the voucher at 0.
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        dblValeMensual = gPARAMS02.ValesDespensaSc
                    Else
                        dblValeMensual = gPARAMS02.ValesDespensaCc
                    End If
                    If dblValeMensual <> 0 Then
                        ' Daily rate = monthly amount over the days in the month the period starts
                        ' in. For example, 900/30*15 = 450.
                        DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        VSDiario = (dblValeMensual / DiasMes) * DiasNoTrabajados
                    End If
                End If
                ' Any positive amount gets one unit added, so the 450 above becomes 451.
                If VSDiario > 0 Then
                    VSDiario += 1
                End If
                .Item("45").Total = VSDiario
                ' If this period plus what was already paid this month stays within the limit, all
                ' of it is exempt. Otherwise the exempt part is what remains of the limit.
                iMonto = IIf(.Item("45").Total + mAnuales.Item("45").AcumuladoMensual <= Exento, .Item("45").Total, Math.Max(0, Exento - mAnuales.Item("45").AcumuladoMensual))
                .Item("EX49").Total = iMonto
                ' EXEN and PGR1 are assigned here, not added to. After this call they hold only
                ' this concept's exempt and taxable parts.
                .Item("EXEN").Total = .Item("EX49").Total
                .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total
                .Item("45").Exento = iMonto
                .Item("45").Gravado = (.Item("45").Total - .Item("45").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works out the exchange-rate difference for code 70 from Cap1 when captured. Otherwise it
    ''' keeps the Total it already has. The whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = (.Item("70").Total - .Item("70").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Passes the settlement's subsidy flag through to CalculaISRFiniquitoIncisoC. This is the
    ''' income-tax step ProcesarCalculoFiniquito calls; it does not call d_51_ISPT_.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out monthly income tax by projecting the taxable amount to a 30.4166-day month,
    ''' applying table 113, and scaling the tax back to the days worked. Months after the first add
    ''' the month's accumulated base and days and subtract the tax already charged. A positive
    ''' result goes to 51. In the closing month a negative result is either refunded through 800 and
    ''' 51A or cleared, depending on the worker's Aplica_Dev_ISR flag.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If

                ElseIf .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                Else
                    Dim dblLI As Double
                    Dim dblCF As Double
                    Dim dblExcedente As Double
                    Dim dblImpuesto As Double
                    Dim dblBase As Double
                    Dim dblTotalDiasTrabajo As Double
                    Dim dblTotalDiasTrabajoAcumulado As Double
                    Dim DiasProyectadosImp As Double

                    ' Days worked this run and days accumulated earlier in the month, each the sum
                    ' of DVIG, DVAC and DPEND.
                    dblTotalDiasTrabajo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    dblTotalDiasTrabajoAcumulado = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                    'Se detarmino que para sacar los dias trabajados para proyectar hacia el año se va a hacer de la siguiente manera:
                    'Si el peridico que se va a calcular es del 1 de enero del 2011 l formula seria Base/ (dias trabajados (NORMA)/30.4166)
                    'Si el peridico a calcular es diferente al primer mes del año seria Base Acumulada Más Base Actual/ (dias trabajados Acumulado + dias trabajados actual)

                    If mPERIODO.IsMesInicio Then
                        If (dblTotalDiasTrabajo) > 0 Then
                            ' For example, PGR1 6000 over 15 days gives a projected monthly base
                            ' of 6000/15*30.4166 ≈ 12166.6. With no days, the raw amount is used
                            ' as the base.
                            DiasProyectadosImp = (.Item("PGR1").Total / dblTotalDiasTrabajo * 30.4166)
                        Else
                            DiasProyectadosImp = .Item("PGR1").Total
                        End If
                    Else

                        If (dblTotalDiasTrabajo + dblTotalDiasTrabajoAcumulado) > 0 Then
                            DiasProyectadosImp = ((.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (dblTotalDiasTrabajo + dblTotalDiasTrabajoAcumulado) * 30.4166)
                        Else
                            DiasProyectadosImp = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        End If
                    End If

                    ' A capture on PGR1 replaces the base and reprojects it over this run's days
                    ' only, leaving out the accumulated days and base.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        DiasProyectadosImp = (.Item("PGR1").Total / dblTotalDiasTrabajo * 30.4166)
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        DiasProyectadosImp = (.Item("PGR1").Total / dblTotalDiasTrabajo * 30.4166)
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        DiasProyectadosImp = (.Item("PGR1").Total / dblTotalDiasTrabajo * 30.4166)
                    End If

                    Dim objImpuestos As CLS_TABLAS_IMPUESTOS
                    objImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(DiasProyectadosImp)

                    dblLI = objImpuestos.LimiteInferior
                    dblCF = objImpuestos.CuotaFija
                    dblExcedente = objImpuestos.Excedente / 100

                    ' Tax is the excess over the lower limit times the rate, plus the fixed fee.
                    ' With a lower limit of 10000, a fee of 1000 and a rate of 20, a base of
                    ' 12166.6 gives 2166.6*0.2+1000 ≈ 1433.3.
                    dblImpuesto = ((DiasProyectadosImp - dblLI) * dblExcedente) + dblCF

                    If mPERIODO.IsMesInicio Then

                        If dblTotalDiasTrabajo > 0 Then
                            ' The monthly tax is scaled back to the days worked. For example,
                            ' 1433.3/30.4166*15 ≈ 706.8.
                            dblImpuesto = dblImpuesto / 30.4166 * dblTotalDiasTrabajo
                        End If
                        .Item("IMP1").Total = dblImpuesto

                    Else
                        If (dblTotalDiasTrabajo + dblTotalDiasTrabajoAcumulado) > 0 Then
                            dblImpuesto = dblImpuesto / 30.4166 * (dblTotalDiasTrabajo + dblTotalDiasTrabajoAcumulado)
                        End If
                        ' Tax already charged this month is subtracted, so IMP1 is only the
                        ' difference owed by this run and may be negative.
                        .Item("IMP1").Total = dblImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    dblBase = .Item("IMP1").Total

                    If dblBase > 0 Then
                        .Item("51").Total = dblBase
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0 'EL FISCO NO DEVUELVE SALDOS EN ESTA CUENTA
                        .Item("51A").Total = 0
                    End If

                    ''-----------------------------------------------------------------------------------------------------
                    ''Inicio Impuesto del mes de Diciembre
                    ''-----------------------------------------------------------------------------------------------------
                    If mPERIODO.IsMesFin Then
                        Dim DiasMes As Integer
                        DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim Inicio As Double
                        Inicio = 0
                        Inicio += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total

                        Inicio = Inicio - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        '----------------------------------------------------------------
                        Inicio += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        Inicio = Inicio - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))
                        If mTRABAJADOR.Aplica_Dev_ISR = True Then
                            ' With refunds allowed, a negative IMP1 becomes a positive refund in
                            ' 800. 51A is set to the credit CRED spread over the month's days,
                            ' times Inicio, as a negative amount. A run with no positive
                            ' perceptions clears IMP1, CRED and 800 instead.
                            If .Item("IMP1").Total < 0 Then
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("CRED").Total / DiasMes * Inicio * -1
                                If .Item("PERC").Total <= 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0
                                End If
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False Then
                            ' Without refunds, a negative tax is cleared along with the credit and
                            ' both 51 and 51A.
                            If .Item("IMP1").Total < 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If
                        End If
                    End If
                    ''-----------------------------------------------------------------------------------------------------
                    ''FIN Impuesto del mes de Diciembre
                    ''-----------------------------------------------------------------------------------------------------
                End If

                ' A captured IMP1 replaces the computed tax last of all. Because this happens
                ' after 51 was set, the capture does not change 51 or 51A.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds extra tax to 51B for the taxable parts of aguinaldo (30), vacation premium (21) and
    ''' annual bonus (04A), each only when the concept is marked with regulation 86. Each part is
    ''' spread to a monthly share over 365 days times 30.4. The tax on salary plus that share, less
    ''' the tax on salary alone, gives a rate that is applied to the whole part.
    ''' </summary>
    Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objFoo As New CLS_IMPUESTOS
        Dim objFooX As New CLS_IMPUESTOS
        Dim objFooV As New CLS_IMPUESTOS
        Try
            'Para Menor a un año
            With mCONCEPTOS
                Dim sueldomensualXcalculoimp As Double
                Dim sueldoMasXcalculoimp As Double
                Dim IsptImpX As Double
                Dim ImporteXA, ImpPriVac, ImporteBono As Double

                With mTRABAJADOR
                    Dim DiasMes As Integer
                    ' The monthly salary is the daily wage times the days in the month the period
                    ' starts in. Its tax, in objFoo, is the baseline that each part is compared
                    ' against.
                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    sueldomensualXcalculoimp = .SueldoDiario * DiasMes
                    objFoo.CalculoReglamento113_(sueldomensualXcalculoimp)
                End With
                'CALCULO DE LA GRATIFICACION POR AÑO TRABAJADO

                If .Item("30").Reglamento = 86 Then  'si entra es para un menor que tenga mas de 16 y menos de 1 año de antiguedad
                    Dim TotalExento30, Prima, Factor As Double
                    ' The aguinaldo part used is Total less its exempt EX30. For example, 3650
                    ' gives a monthly share of 3650/365*30.4 = 304. If the tax rises by 60, the
                    ' rate is about 0.197, and 3650*0.197 ≈ 720.
                    TotalExento30 = .Item("30").Total - .Item("EX30").Total
                    Prima = TotalExento30 / 365 * 30.4
                    sueldoMasXcalculoimp = sueldomensualXcalculoimp + Prima
                    objFooX.CalculoReglamento113_(sueldoMasXcalculoimp)
                    IsptImpX = (objFooX.ISPT - objFoo.ISPT)

                    If Prima <> 0 Then
                        Factor = IsptImpX / Prima
                        ImporteXA = TotalExento30 * Factor
                    Else
                        ImporteXA = 0
                    End If
                Else
                    ImporteXA = 0
                End If


                If .Item("21").Reglamento = 86 Then  'si entra es para un menor que tenga mas de 16 y menos de 1 año de antiguedad
                    Dim PVExento, PriVac, FactorV As Double
                    ' The vacation premium part is handled the same way, with EX21 as the exempt
                    ' part.
                    PVExento = .Item("21").Total - .Item("EX21").Total
                    PriVac = PVExento / 365 * 30.4
                    sueldoMasXcalculoimp = sueldomensualXcalculoimp + PriVac
                    objFooV.CalculoReglamento113_(sueldoMasXcalculoimp)
                    IsptImpX = (objFooV.ISPT - objFoo.ISPT)

                    If PriVac <> 0 Then
                        FactorV = IsptImpX / PriVac
                        ImpPriVac = PVExento * FactorV
                    Else
                        ImpPriVac = 0
                    End If
                Else
                    ImpPriVac = 0
                End If

                If .Item("04A").Reglamento = 86 Then  'si entra es para un menor que tenga mas de 16 y menos de 1 año de antiguedad
                    Dim BonoExe, BonoAnuexento, FactorA As Double
                    ' The annual bonus uses its whole Total, with no exempt part taken off. It
                    ' reuses objFooV, which is recalculated before it is read.
                    BonoAnuexento = .Item("04A").Total
                    BonoExe = BonoAnuexento / 365 * 30.4
                    sueldoMasXcalculoimp = sueldomensualXcalculoimp + BonoExe
                    objFooV.CalculoReglamento113_(sueldoMasXcalculoimp)
                    IsptImpX = (objFooV.ISPT - objFoo.ISPT)

                    If BonoExe <> 0 Then
                        FactorA = IsptImpX / BonoExe
                        ImporteBono = BonoAnuexento * FactorA
                    Else
                        ImporteBono = 0
                    End If
                Else
                    ImporteBono = 0
                End If

                ' 51B is added to, so it keeps whatever it held before this step.
                .Item("51B").Total += (ImporteXA + ImpPriVac + ImporteBono)
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C to the extra taxable amount PGR3 times the effective tax rate on the monthly
    ''' salary, computed without the employment subsidy. For example, a monthly salary of 12000 with
    ''' tax 1200 gives a rate of 0.1, so a PGR3 of 5000 gives 500. With PGR3 at zero or no positive
    ''' tax, 51C is left untouched.
    ''' </summary>
    Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ValorDiario As Double = 0
        Dim objFoo As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                Dim DiasMes As Integer
                Dim sueldomensualXcalculoimp As Double
                Dim Sueldoextraordinario As Double
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                sueldomensualXcalculoimp = mTRABAJADOR.SueldoDiario * DiasMes


                If .Item("PGR3").Total > 0 Then
                    objFoo.CalculoReglamento113SinSubsEmp_(sueldomensualXcalculoimp)
                    If objFoo.ISPT > 0 Then
                        ValorDiario = objFoo.ISPT / sueldomensualXcalculoimp
                        Sueldoextraordinario = .Item("PGR3").Total * ValorDiario
                        .Item("51C").Total = Sueldoextraordinario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the savings-fund refund for code 54B. A captured concept, or any nonzero Cap1,
    ''' takes Cap1 even if it is 0. Otherwise Cap2 or Cap3 is used, and failing both it is twice the
    ''' year's accumulated 54, less what 54B already returned, plus twice this run's 54, plus any
    ''' captured 54C. For example, an accumulated 5000 and a period 200 with nothing returned give
    ''' 10000+400 = 10400.
    ''' </summary>
    Overrides Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54B").Cap1 <> 0 Or .Item("54B").Capturado Then
                    .Item("54B").Total = .Item("54B").Cap1
                ElseIf .Item("54B").Cap2 <> 0 Then
                    .Item("54B").Total = .Item("54B").Cap2
                ElseIf .Item("54B").Cap3 <> 0 Then
                    .Item("54B").Total = .Item("54B").Cap3
                Else
                    .Item("54B").Total = (mANUALES.Item("54").AcumuladoAnual * 2) - mANUALES.Item("54B").AcumuladoAnual
                    .Item("54B").Total += (.Item("54").Total * 2)
                    If .Item("54C").Capturado Then
                        If .Item("54C").Cap1 <> 0 Then
                            .Item("54B").Total += .Item("54C").Cap1
                        ElseIf .Item("54C").Cap2 <> 0 Then
                            .Item("54B").Total += .Item("54C").Cap2
                        ElseIf .Item("54C").Cap3 <> 0 Then
                            .Item("54B").Total += .Item("54C").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues are set only from a capture, as Cap1 or else 0. ProcesarCalculoFiniquito calls
    ''' this only when perceptions are positive.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance takes the first nonzero capture. With none, or with no capture at all, Total
    ''' keeps its previous value.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as the 54B refund, plus the year's accumulated payouts of 44 and 44A.
    ''' ProcesarCalculoFiniquito does not call it.
    ''' </summary>
    Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    .Item("71").Total = (mACUMULADOS.Item("54").AcumuladoAnual * 2) - mACUMULADOS.Item("71").AcumuladoAnual
                    .Item("71").Total += (.Item("54").Total * 2)
                    .Item("71").Total += (mACUMULADOS.Item("44").AcumuladoAnual + mACUMULADOS.Item("44A").AcumuladoAnual)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out absence days for code DAUS from two counts of lost punctuality and attendance
    ''' bonuses and from gdtFALTAS rows of type 'O' in the period. Each Faltas1 occurrence also
    ''' costs 0.1666 of a paid day. That amount is taken off DVIG, so c_DVIG_DIAS_TRABAJADOR_ must
    ''' already have run.
    ''' </summary>
    Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim Faltas1 As Double
                Dim Faltas2 As Double
                Dim TotalDescToAgregar As Double
                Dim TotalFaltasAsitencia As Integer = 0

                Faltas1 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                Faltas2 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)

                Dim strF As String
                strF = "(cve146='" & mTRABAJADOR.Clave & "')" & _
                       " and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & _
                        "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" & _
                       " and (tipo='O')"

                ' Each matching row counts as one absence. The dates are compared in
                ' day-month-year form.
                TotalFaltasAsitencia = gdtFALTAS.Select(strF).Length


                If Faltas1 >= 1 Then
                    ' For example, two Faltas1 take 0.3332 days off DVIG and add them to DAUS on
                    ' top of the counts themselves.
                    TotalDescToAgregar = (Faltas1 * 0.1666)
                    .Item("DVIG").Total -= TotalDescToAgregar
                    .Item("DAUS").Total = Faltas2 + Faltas1 + TotalDescToAgregar + TotalFaltasAsitencia
                Else
                    .Item("DAUS").Total = Faltas2 + Faltas1 + TotalFaltasAsitencia
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the exempt parts of the severance concepts. It runs after codes 32, 32A, 32B and
    ''' 33 are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash-paid workers, FINI is net pay, perceptions less deductions. The payment type is
    ''' compared trimmed and in any case. ProcesarCalculoFiniquito does not call this or the card
    ''' and check variant below.
    ''' </summary>
    Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills any perception concept ("P") that earlier steps left at 0. It takes the first nonzero
    ''' capture, makes the concept wholly taxable when its class is "NORMAL", and otherwise sets
    ''' Gravado to 0. Concepts that already have an amount are skipped. Nothing is added to PGR1
    ''' here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                  Operacion As String)
        Dim mCC As CLS_CONCEPTO
        Try
            For Each mCC In mCONCEPTOS
                If mCC.TipoConcepto.Trim.ToUpper = "P" And mCC.Total = 0 Then
                    If mCC.Capturado Then
                        If mCC.Cap1 <> 0 Then
                            mCC.Total = mCC.Cap1
                        ElseIf mCC.Cap2 <> 0 Then
                            mCC.Total = mCC.Cap2
                        ElseIf mCC.Cap3 <> 0 Then
                            mCC.Total = mCC.Cap3
                        Else
                            mCC.Total = 0
                        End If
                    End If
                    mCC.Exento = 0
                    mCC.Gravado = IIf(mCC.ClaseCon = "NORMAL", mCC.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of the hire date in the current or previous year,
    ''' measured against today. For example, someone hired on 15 March gets 15 March of this year
    ''' when run in June, and of last year when run in February. A 29 February hire date becomes 28
    ''' February in non-leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim Fecha As String

        If Mes = 2 And Dia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                Fecha = CStr((Dia - 1)) + "/" + CStr(Mes) + "/" + Date.Now.Year.ToString
            Else
                Fecha = CStr(Dia) + "/" + CStr(Mes) + "/" + Date.Now.Year.ToString
            End If
        Else
            Fecha = CStr(Dia) + "/" + CStr(Mes) + "/" + Date.Now.Year.ToString
        End If


        Dim RegresaFecha As Date
        Dim FechaFormateada As Date
        ' The text is built day first, and Convert.ToDateTime reads it with the current culture.
        ' So it is read correctly only where dates are written day before month.
        FechaFormateada = Convert.ToDateTime(Fecha)
        ' A positive day difference means this year's anniversary is already behind the current
        ' time. Otherwise the previous year's date is built the same way.
        If DateDiff(DateInterval.Day, FechaFormateada, Date.Now) > 0 Then
            RegresaFecha = FechaFormateada
        Else
            If Mes = 2 And Dia = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    Fecha = CStr((Dia - 1)) + "/" + CStr(Mes) + "/" + (Date.Now.Year - 1).ToString
                Else
                    Fecha = CStr(Dia) + "/" + CStr(Mes) + "/" + (Date.Now.Year - 1).ToString
                End If
            Else
                Fecha = CStr(Dia) + "/" + CStr(Mes) + "/" + (Date.Now.Year - 1).ToString
            End If

            RegresaFecha = Convert.ToDateTime(Fecha)

        End If

        Return RegresaFecha
    End Function


    ''' <summary>
    ''' Runs one worker's settlement in a fixed order: day counts, perceptions, severance
    ''' exemptions, savings and vouchers, a fallback for perceptions still at zero, perception
    ''' totals, then tax and deductions, and finally the totals again. The order matters because
    ''' later steps read what earlier ones wrote, such as DVIG for absences, 42 for 44 and 44A, and
    ''' PGR1 for tax.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                    , mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try

            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must come after DVIG is set, since absences subtract part of a day from it.
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after all four severance concepts have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The fund contribution 42 must exist before the 44 and 44A payouts add it in. 44 also
            ' has to come before 44A because of how EX44 is set and then added to.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after every specific perception so it only fills concepts still at zero.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception totals are needed here so the deduction and tax steps, and the
            ' perceptions check further down, can read them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Runs between the totals and the tax, with the loan liquidation flag passed through.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Union dues, registration and this life insurance apply only when there are positive
            ' perceptions.
            If mCONCEPTOS("PERC").Total > 0 Then
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions and deductions are totalled again once every deduction is in, before the
            ' net and percentage steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
