' Computes the pay concepts of a worker's termination run. Each concept method reads what was
' captured for a concept (Capturado, Cap1 to Cap3) or derives it from the daily wage, dates,
' balances and the global parameters in gParams02, then writes the concept's Total and, for most
' concepts, splits it into Exento and Gravado. Many methods also post the exempt part to a
' matching EX concept and add the taxable part to PGR1. All state is shared through the concept
' collection passed in and keyed by concept code, so later steps read values such as DVIG, DVAC,
' EX10, 40B or 45 that earlier steps wrote, in the order ProcesarCalculoFiniquito fixes. Each
' concept method catches its own exception and shows it in a message box, leaving its concept as
' far as it got.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' The collections are passed ByVal, but their items are objects whose properties are set in place,
''' so every write is seen by the caller and by each later step of the same run.
''' </summary>
Public Class CLS_CRYSTAL_MELTANIA_CV_fin : Inherits CLS_CRYSTAL_MELTANIA_CV

    Private OPERACION As String

    Public Sub New()

    End Sub
#Region "Conceptos"
    ''' <summary>
    ''' Prices overtime items 10 and 11 per hour and items 17 and 18 per day, and splits each into
    ''' exempt and taxable parts. Items 17 and 18 share one exemption limit with item 10: each later
    ''' item can only use the room that EX10, and then EX17, left, so the blocks below depend on
    ''' running in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim SueldoDiario As Double
                Dim TopeExento As Double
                ' Factor is 1 when item 10's Cap1 is below 9 and 2 from 9 up, and it scales every
                ' exemption limit in this method, including those for 17 and 18. With a daily base
                ' of 100, 6 hours give a limit of 100 × 5 × 1 = 500, while 10 hours give 1000.
                Dim Factor As Integer


                'Reset de Conceptos
                .Item("10").Total = 0
                ' Items 10, 11 and EX10 are zeroed on every call so a rerun does not keep old
                ' amounts; 17, 18, EX17 and EX18 are not, so they keep their earlier Total when no
                ' branch below assigns them.
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                'Calcula Factor de Horas extras.
                Factor = IIf(.Item("10").Cap1 < 9, 1, 2)

                SueldoDiario = mTRABAJADOR.SueldoDiario

                ' Nothing is priced unless item 10 was captured. Cap1 is hours and Cap2 a ready
                ' amount, and only one of them may be nonzero: if both are nonzero, or both zero,
                ' Total stays at the 0 set above.
                If .Item("10").Capturado Then
                    'Captura con Cantidad de Horas
                    'Captura con Importe
                    'Calcula el Importe de las Horas Extras
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' The hourly wage is the daily wage over 8, paid twice: a daily wage of
                        ' 400 and Cap1 = 6 give 400 / 8 × 2 × 6 = 600.
                        .Item("10").Total = (SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If


                    ' IIf evaluates both parameter reads before choosing; Exento_UMA selects the
                    ' UMA daily value as the base of the limit, otherwise the minimum wage.
                    TopeExento = IIf(.Item("10").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf) * 5 * Factor


                    ' A worker earning at most the minimum wage gets the whole amount exempt, and
                    ' nothing is added to PGR1 for it.
                    If mTRABAJADOR.SueldoDiario <= gParams02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the limit. With 600 paid and
                        ' a limit of 500, half is 300, so 300 is exempt, 300 taxable and 300 goes
                        ' to PGR1; with 1200 paid, half is 600, which is above 500, so only 500 is
                        ' exempt.
                        If .Item("10").Total / 2 <= TopeExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            ' PGR1 gathers taxable shares with += across many methods of this
                            ' class and is not reset here, so its value at any point depends on
                            ' what earlier steps added.
                            .Item("PGR1").Total += .Item("10").Total / 2

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = TopeExento

                            ' PGR1 takes everything above the exempt part, not just the other
                            ' half: 1200 paid with a limit of 500 adds 700.
                            .Item("PGR1").Total += .Item("10").Total - TopeExento

                            .Item("10").Exento = TopeExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                If .Item("11").Capturado Then
                    ' Item 11 is three times the hourly wage per hour in Cap1, fully taxable and
                    ' added whole to PGR1: 400 / 8 × 3 × 4 = 600. Cap2 is not read for this item.
                    .Item("11").Total = SueldoDiario / 8 * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Item 17 is priced per day rather than per hour: Cap1 days × daily wage × 2, or
                ' Cap2 as a ready amount; 2 days at 400 give 1600.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = SueldoDiario * 2 * .Item("17").Cap1
                    End If


                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If


                    ' The limit still uses Factor, which comes from item 10's hours, not from any
                    ' value of item 17.
                    TopeExento = IIf(.Item("17").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf) * 5 * Factor


                    If mTRABAJADOR.SueldoDiario <= gParams02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The room left for 17 is the limit minus what EX10 already took. With a
                        ' limit of 500 and EX10 = 300, half of a 1600 item 17 is 800, which passes
                        ' 500, so EX17 = 500 − 300 = 200 and 1400 goes to PGR1.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= TopeExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2


                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = TopeExento - .Item("EX10").Total

                            ' PGR1 gets 17's Total less its exempt share, the same figure that
                            ' becomes Gravado two lines below.
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total


                            .Item("17").Exento = TopeExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                ' Item 18 follows the same per-day rule as 17 and competes for the same limit, now
                ' reduced by both EX10 and EX17; EX17 is read as it stands even when 17 was not
                ' captured in this run.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = SueldoDiario * 2 * .Item("18").Cap1
                    End If


                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If


                    TopeExento = IIf(.Item("18").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf) * 5 * Factor


                    If mTRABAJADOR.SueldoDiario <= gParams02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= TopeExento Then
                            .Item("EX18").Total = .Item("18").Total / 2

                            .Item("PGR1").Total += .Item("18").Total / 2

                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' With a limit of 500, EX10 = 300 and EX17 = 150, only 50 of item 18
                            ' can be exempt and the rest of its Total goes to PGR1.
                            .Item("EX18").Total = TopeExento - .Item("EX10").Total - .Item("EX17").Total

                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total


                            .Item("18").Exento = TopeExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            ' The error is only shown; concepts already written keep their values and the run
            ' carries on with its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Sunday premium item 19 as days × daily wage × gParams02.PrimaDominical, with each
    ''' day's exemption capped at one daily base. Cap2 takes precedence over Cap1, and only the Cap1
    ''' path applies the exclusions by worker type, department, position and rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TopeExento As Double


                ' The block runs when either Cap is nonzero even if Capturado is False; a captured
                ' item with both Caps at zero is left untouched.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then

                        ' Example: Cap2 = 2, a daily wage of 400 and a premium rate of 0.25 give 2
                        ' × 400 × 0.25 = 200. With a base of 150 the limit is 300, so all 200 is
                        ' exempt; with a base of 80 the limit is 160, so 160 is exempt and 40 is
                        ' taxable and added to PGR1.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gParams02.PrimaDominical


                        TopeExento = IIf(.Item("19").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
                        If .Item("19").Total > (TopeExento * .Item("19").Cap2) Then
                            .Item("EX19").Total = TopeExento * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (TopeExento * .Item("19").Cap2)
                            .Item("19").Exento = TopeExento * .Item("19").Cap2

                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr tests whether the worker's code occurs anywhere inside the
                        ' parameter string, so a code that is a substring of a listed one also
                        ' matches. A match clears Capturado and GoTo jumps to the Fin label at the
                        ' end of the function, leaving Total, EX19 and PGR1 as they were.
                        If InStr(gParams02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : GoTo fin
                        If InStr(gParams02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : GoTo fin
                        If InStr(gParams02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : GoTo fin
                        ' Workers whose first or second rest day is DOMINGO get no premium through
                        ' Cap1; both rest-day values are trimmed before the comparison.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo fin

                        ' Cap1 is the number of Sundays and is priced exactly like Cap2 above,
                        ' with one daily base of exemption per Sunday.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gParams02.PrimaDominical

                        TopeExento = IIf(.Item("19").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
                        If .Item("19").Total > (TopeExento * .Item("19").Cap1) Then
                            .Item("EX19").Total = TopeExento * .Item("19").Cap1

                            .Item("PGR1").Total += .Item("19").Total - (TopeExento * .Item("19").Cap1)
                            .Item("19").Exento = TopeExento * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
Fin:
    End Function

    ''' <summary>
    ''' Computes vacation days and pay for item 20A in one of three ways: captured days or amount, a
    ''' prorated share since the last work anniversary, or, for settlement key F09, a day count
    ''' looked up by whole years worked. It then copies the day count to DVAC and, when 21 was
    ''' neither captured nor given a Cap3, seeds 21's Cap1 and sets Capturado, so
    ''' p_21_PRIMA_VACACIONAL_FIN_, called right after 20B, takes its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            Try
                'El mFINIQUITO.ClaveFiniquito<> "F09" Or  "F07" , "F11"  Entonces siginifica que es un finniquito normal, y que se calcularan por días desde 
                'mFINIQUITO.FechaIngreso y .FechaBaja. para BAJAS IMSS
                If .Item("20A").Capturado Then
                    ' Captured: Cap1 is days priced at the daily wage; when Cap1 is 0, Cap2 is
                    ' taken as the amount.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    ' A captured 20A is wholly taxable and goes straight into PGR1; Cap1 is kept
                    ' as entered, so DVAC and 21 later receive the captured days, or 0 when an
                    ' amount was captured instead.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim DiasVacaciones As Integer
                    Dim FechaUltimoAniversario As Date
                    Dim PorVacPer As Double
                    Dim Vacaciones, VacacionesMonto, PrimaVacacional As Double
                    Dim AcumuladoAusentismo As Double

                    ' 21 is cleared here so that, when its Cap3 is 0, the seeding step at the end
                    ' of the method refills it from this run's vacation days rather than from an
                    ' earlier capture.
                    .Item("21").Cap1 = 0
                    .Item("21").Capturado = False

                    AcumuladoAusentismo = 0

                    FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    'Validacion Para No Calcular Vacaciones Por Primera Vez A Pagos De Finiquito
                    If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then
                        ' When the leaving date falls before the anniversary found, counting
                        ' starts one year earlier so that it does not begin after the leaving
                        ' date.
                        FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                    End If


                    ' The count is inclusive of both ends: from an anniversary on 1 March to a
                    ' leaving date of 31 August, DateDiff gives 183, plus 1 makes 184.
                    DiasVacaciones = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1


                    ' The yearly entitlement is spread per day: 12 days a year over 184 days give
                    ' 12 / 365 × 184 ≈ 6.05 days, worth about 2419.73 at a daily wage of 400.
                    ' AcumuladoAusentismo is 0, so it adds nothing to that figure.
                    PorVacPer = (mTRABAJADOR.PrestacionVacaciones) / 365  'en dias por el año

                    Vacaciones = AcumuladoAusentismo + (PorVacPer * (DiasVacaciones))
                    VacacionesMonto = Vacaciones * mTRABAJADOR.SueldoDiario

                    PrimaVacacional = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional days, which feed DVAC and 21's Cap1 at the end of
                    ' the method.
                    .Item("20A").Cap1 = Vacaciones
                    .Item("20A").Total = VacacionesMonto

                    .Item("PGR1").Total += VacacionesMonto


                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then


                    ' F09 path: whole years from entry to leaving date, at least 1, select the row
                    ' of mFINIQUITO.FactoresDiferentes whose VACACIONES_DIF column gives the days.
                    ' A Nothing table or a null value leaves 0 days, and unlike the other two
                    ' paths nothing is added to PGR1.
                    Dim DiasVacaciones As Integer
                    Dim AnosTrabajados As Integer
                    Dim Vacaciones As Double
                    Dim dtFactores As DataTable
                    Dim drFactor As DataRow

                    .Item("21").Cap1 = 0
                    .Item("21").Capturado = False
                    'Calculo de Años Trabajados
                    DiasVacaciones = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ' Integer division drops the remainder: 547 and 548 days both give 1 year. The
                    ' Truncate below works on that already whole value.
                    AnosTrabajados = DiasVacaciones \ 365
                    AnosTrabajados = Convert.ToInt32(Decimal.Truncate(AnosTrabajados))
                    AnosTrabajados = IIf(AnosTrabajados <= 0, 1, AnosTrabajados)
                    'Calcula las Vacaciones
                    Vacaciones = 0
                    dtFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosTrabajados) 'Este Parametro Determina Que Se Deben De Buscar Los Factores Nuevos
                    If Not dtFactores Is Nothing Then
                        drFactor = dtFactores.Rows(0)
                        ' IIf evaluates both arguments; reading a null column returns DBNull
                        ' without failing, and the check then chooses 0.
                        Vacaciones = IIf(Not IsDBNull(drFactor("VACACIONES_DIF")), drFactor("VACACIONES_DIF"), 0)
                    End If

                    .Item("20A").Cap1 = Vacaciones
                    ' Priced at the current daily wage: 12 days at 400 give 4800.
                    .Item("20A").Total = Vacaciones * mTRABAJADOR.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If


                'Esta operacion se realiz para poder capturar vacaciones, una en finiquito y otra en Nómina NOrmal
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1


                ' Seeds the prima vacacional only when 21 has no Cap3 and is not captured. After
                ' the clears above this holds on both computed paths whenever Cap3 is 0, while on
                ' the captured path a 21 the user captured is kept as it is.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as item 20B. A captured Cap1 is the balance; otherwise,
    ''' when PagaVac is SI, the first row of gdtVACACIONESSALDOS for the worker gives SALDO,
    ''' PRESTACION and DURACION. Total is balance × daily wage, all of it taxable, and it is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                ' These locals are Integers, so a fractional balance is rounded on assignment,
                ' with halves going to the even number: 2.5 days become 2.
                Dim SaldoVacaciones As Integer = 0
                Dim PrestacionVacaciones As Integer = 0
                Dim DuracionVacaciones As Integer = 0
                Dim drSalgoVacacion As DataRow()

                If .Item("20B").Capturado Then
                    SaldoVacaciones = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then

                        ' The worker key is joined into a DataTable filter string; when several
                        ' rows match, only the first is used.
                        drSalgoVacacion = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If drSalgoVacacion.Length > 0 Then
                            SaldoVacaciones = drSalgoVacacion(0)("SALDO")
                            PrestacionVacaciones = drSalgoVacacion(0)("PRESTACION")
                            DuracionVacaciones = drSalgoVacacion(0)("DURACION")

                            .Item("20B").Cap1 = SaldoVacaciones
                            .Item("20B").Cap2 = PrestacionVacaciones
                            .Item("20B").Cap3 = DuracionVacaciones
                        End If
                    End If
                End If

                ' The Caps are rewritten from the locals on every path: a captured entry keeps its
                ' Cap1, rounded to whole days, but loses Cap2 and Cap3, and with no matching row
                ' or a PagaVac other than SI all three become 0 and so does Total.
                .Item("20B").Cap1 = SaldoVacaciones
                .Item("20B").Cap2 = PrestacionVacaciones
                .Item("20B").Cap3 = DuracionVacaciones

                ' At a daily wage of 400, a balance of 5 days pays 2000.
                .Item("20B").Total = SaldoVacaciones * mTRABAJADOR.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    'Prima Vacacional 
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Chooses between the captured and the proportional prima vacacional. 21 counts as
        ' captured when its Capturado flag is set or its Cap3 is nonzero, which
        ' p_20A_VacacionesProporcion usually arranges by seeding Cap1 and Capturado just before.
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes aguinaldo item 30 and its exemption. Captured: Cap1, or else Cap2, is the amount
    ''' itself, not days. Otherwise, except for F09, it is prorated over the days from 1 January of
    ''' the leaving year, or from the entry date if later, to the leaving date, less unexcused
    ''' absences; F09 takes a day count found by whole years worked. The exempt limit is 30 daily
    ''' bases less what was already exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mTopeExento As Double

        With mCONCEPTOS
            Try
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'Fecha Ingreso Mayor 1 1 año Mayor 
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim FechaInicioAguinaldo As Date
                        Dim AusentismosInjustificados As String
                        Dim dRowsAusentismos As DataRow()
                        Dim dtAusentismos As DataTable

                        Dim mDiasFaltas As Integer
                        Dim AguinaldoDiasInjustificados As Integer = 0
                        Dim PorAgui As Double
                        Dim Aguinaldo As Double
                        Dim AguinaldoMonto As Double
                        Dim AcumuladoAusentismo As Double
                        Dim DiasProporcionales As Integer

                        'Determina Fecha Inicio Aguinaldo
                        FechaInicioAguinaldo = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        ' The text 01/01/yyyy reads as 1 January under day-first and month-first
                        ' cultures alike. An entry date within the leaving year moves the start
                        ' forward to that date.
                        If mFINIQUITO.FechaIngreso >= FechaInicioAguinaldo Then FechaInicioAguinaldo = mFINIQUITO.FechaIngreso


                        dtAusentismos = mTRABAJADOR.GetAusentismos
                        If Not dtAusentismos Is Nothing Then
                            ' Counts absence rows of types F, P, X and S inside the window, one
                            ' day per row; dates are written as MM/dd/yyyy between # signs, the
                            ' form DataTable filter expressions use for dates.
                            AusentismosInjustificados = "(fecha_ausentismo>=#" & Format(FechaInicioAguinaldo, "MM/dd/yyyy") &
                                "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") &
                                "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                            dRowsAusentismos = dtAusentismos.Select(AusentismosInjustificados)
                            AguinaldoDiasInjustificados = dRowsAusentismos.Length
                        End If


                        ' Example: a leaving date of 30 June in a non-leap year gives 180 + 1 =
                        ' 181 days, and 3 absences leave 178. An entitlement of 15 days gives 15 /
                        ' 365 × 178 ≈ 7.32 days, about 2926.03 at 400 a day.
                        DiasProporcionales = DateDiff(DateInterval.Day, FechaInicioAguinaldo, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 - AguinaldoDiasInjustificados


                        PorAgui = mTRABAJADOR.PrestacionAguinaldo / 365
                        AcumuladoAusentismo = 0
                        mDiasFaltas = DiasProporcionales


                        Aguinaldo = AcumuladoAusentismo + (PorAgui * (mDiasFaltas))
                        AguinaldoMonto = Aguinaldo * mTRABAJADOR.SueldoDiario

                        ' Cap1 keeps the fractional days, 7.32 in the example, while Total holds
                        ' the amount.
                        .Item("30").Cap1 = PorAgui * mDiasFaltas
                        .Item("30").Total = AguinaldoMonto

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim DiasAguinaldo As Integer
                        Dim AnosTrabajados As Integer
                        Dim dtFactores As DataTable
                        Dim drFactor As DataRow
                        ' Aguinaldo is an Integer, so a fractional AGUINALDO_DIF is rounded on
                        ' assignment before it becomes Cap1 and is priced.
                        Dim Aguinaldo As Integer

                        DiasAguinaldo = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        AnosTrabajados = DiasAguinaldo \ 365
                        AnosTrabajados = Convert.ToInt32(Decimal.Truncate(AnosTrabajados))
                        AnosTrabajados = IIf(AnosTrabajados <= 0, 1, AnosTrabajados)

                        'Calcula el Aguinaldo
                        Aguinaldo = 0
                        dtFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosTrabajados) 'Este Parametro Determina Que Se Deben De Buscar Los Factores Nuevos
                        If Not dtFactores Is Nothing Then
                            drFactor = dtFactores.Rows(0)
                            Aguinaldo = IIf(Not IsDBNull(drFactor("AGUINALDO_DIF")), drFactor("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = Aguinaldo
                        .Item("30").Total = Aguinaldo * mTRABAJADOR.SueldoDiario

                    End If
                End If

                ' With a base of 100 the yearly limit is 3000; if 1000 was already exempted this
                ' year (EX30's AcumuladoAnual), 2000 remains, and a negative remainder is raised
                ' to 0.
                mTopeExento = IIf(.Item("30").Exento_UMA, gParams02.UMA_Diario * 30, gParams02.SalarioMinimoDf * 30)


                mTopeExento -= mANUALES.Item("EX30").AcumuladoAnual
                mTopeExento = IIf(mTopeExento < 0, 0, mTopeExento)


                ' Continuing the example, 2926.03 is above 2000, giving 2000 exempt and 926.03
                ' taxable; a Total of 1500 would be all exempt, and a remaining limit of 0 makes
                ' it all taxable. Item 30 is not added to PGR1 here.
                If .Item("30").Total > mTopeExento And mTopeExento > 0 Then
                    .Item("EX30").Total = mTopeExento

                    .Item("30").Exento = mTopeExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mTopeExento And mTopeExento > 0 Then
                    .Item("EX30").Total = .Item("30").Total

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mTopeExento = 0 Then
                    .Item("EX30").Total = 0

                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets indemnification item 32. Outside settlement key F05 the daily wage prices days; under
    ''' F05 the item's own Cap3 is the daily rate. Uncaptured amounts come from mFINIQUITO in this
    ''' priority: AntiguedadMonto, IndemnizacionMeses × 30 days, IndeminizacionDias, then
    ''' AntiguedadDias, and if all are zero Total keeps its prior value. F05 always takes the
    ''' derived branch, even when 32 was captured.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")

                If .Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' Captured: Cap1 is days at the daily wage; otherwise the first nonzero of
                    ' Cap2 and Cap3 is taken as the amount.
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
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is backed out from the amount: 12000 at a daily wage of 400 is
                        ' recorded as 30 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' 3 months give Cap1 = 90 days and Total = 90 × 400 = 36000 at a daily
                        ' wage of 400.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Under F05, Cap3 is the rate that turns the amount into days and days
                        ' into an amount, so it has to hold a value before this step runs.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * .Cap3)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias * .Cap3)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 32A. Captured: Cap1 is the factor and Cap2 the amount. Otherwise the factor is
    ''' AntiguedadDias / 365, raised to the next whole number when its fraction is 0.49 or more and
    ''' kept as it is below that. A positive factor is then applied for key F03 or for workers with
    ''' Antiguedad of 15 or more, overwriting even a captured amount; the whole Total is taxable and
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim TopeExento As Double
        Dim DiasIndemnizacion As Double

        Try
            TopeExento = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)


            If mCONCEPTOS.Item("32A").Capturado Then
                DiasIndemnizacion = mCONCEPTOS.Item("32A").Cap1
                ' A captured Cap2 becomes Total directly and Cap1 feeds the factor used below, so
                ' for F03 or long-tenure workers a positive captured Cap1 leads to a recomputed
                ' Total.
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                DiasIndemnizacion = mFINIQUITO.AntiguedadDias

                DiasIndemnizacion = DiasIndemnizacion / 365

                'Esto para que la cantidad no tenga decimales no se puede cargar a la base
                If DiasIndemnizacion - Convert.ToDouble((Decimal.Truncate(DiasIndemnizacion))) >= 0.49 Then
                    DiasIndemnizacion = Convert.ToDouble(Decimal.Truncate(DiasIndemnizacion) + Decimal.One)
                Else
                    DiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            If DiasIndemnizacion > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then 'renuncia

                    ' Cap1 = factor × Antiguedad × 365: a factor of 8 and Antiguedad 7.5 give 8 ×
                    ' 2737.5 = 21900, and Total is that times the daily wage. When both conditions
                    ' hold, the second block writes the same values again.
                    mCONCEPTOS.Item("32A").Cap1 = DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 32B is set only from a captured Cap1; otherwise its Total is left unchanged. No exempt
    ''' or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes seniority premium item 33 on a daily rate capped at twice the exemption base.
    ''' Captured: Cap1 days at that rate, or Cap2 as an amount. Otherwise it is priced for key F03
    ''' or for workers with Antiguedad of 15 or more, as rate × mFINIQUITO.PrimaAntiguedad × years.
    ''' Exento and Gravado are not set here; c_EXENTOS_INDEMNIZACION_ runs right after it in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim TopeExento As Double

            TopeExento = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)


            With mTRABAJADOR
                If mCONCEPTOS.Item("33").Capturado Then

                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        ' With a base of 100 the rate cap is 200: a daily wage of 400 is priced at
                        ' 200, one of 150 at 150.
                        If mTRABAJADOR.SueldoDiario > (TopeExento * 2) Then
                            mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * (TopeExento * 2))
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If

                Else
                    Dim Años As Double

                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Años = mFINIQUITO.Antiguedad
                        ' Years round up from a fraction of 0.49: 5.6 years become 6 and 5.3
                        ' become 5. With a rate of 200 and PrimaAntiguedad 12, 6 years give 200 ×
                        ' 12 × 6 = 14400.
                        If Años - Convert.ToDouble((Decimal.Truncate(Años))) >= 0.49 Then
                            Años = Convert.ToDouble(Decimal.Truncate(Años) + Decimal.One)
                        Else
                            Años = Convert.ToDouble(Decimal.Truncate(Años))
                        End If


                        If mTRABAJADOR.SueldoDiario > (TopeExento * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = ((TopeExento * 2) * mFINIQUITO.PrimaAntiguedad * Años)
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Años
                        End If

                    End If

                    ' The test reads the worker's Antiguedad, while the years come from
                    ' mFINIQUITO.Antiguedad; when this and F03 both apply, the same values are
                    ' written twice.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Años = mFINIQUITO.Antiguedad
                        If Años - Convert.ToDouble((Decimal.Truncate(Años))) >= 0.49 Then
                            Años = Convert.ToDouble(Decimal.Truncate(Años) + Decimal.One)
                        Else
                            Años = Convert.ToDouble(Decimal.Truncate(Años))
                        End If


                        If mTRABAJADOR.SueldoDiario > (TopeExento * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = ((TopeExento * 2) * mFINIQUITO.PrimaAntiguedad * Años)
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Años
                        End If


                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 40B takes a captured Cap1 as its amount; otherwise Total keeps what earlier steps left
    ''' in it. Either way the whole Total is taxable and added to PGR1, so
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_, which adds to 40B afterwards, posts its own share to PGR1
    ''' separately.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1

                End If
                .Item("PGR1").Total += .Item("40B").Total
                'Neto
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 41A takes a captured Cap2, or Cap1 when Cap2 is 0, and copies it to 53E. Uncaptured,
    ''' Total keeps its earlier value and 53E is not touched, but that Total is still added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' A captured 41C is paid as days × daily wage and added to 40B.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' This adds to 40B after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added
                    ' the 40B Total to PGR1, because ProcesarCalculoFiniquito runs that method
                    ' first. Only 41C's own amount is added to PGR1 below.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total

                    'Neto
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If
                ' PGR1 gets 41C's amount whether or not it was captured; an uncaptured 41C adds
                ' whatever Total it already held, and 40B is left unchanged in that case.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund as item 44, fully exempt. Captured: the first nonzero of
    ''' Cap1, Cap2 and Cap3. Otherwise the balance of savings concept 54, when present, plus this
    ''' run's 42 Total. EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it,
    ''' so this method has to run first for EX44 to hold both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' EX44 is replaced, not added to, so any earlier EX44 value is discarded here.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    'El Saldo del Fondo De Ahorro Por sus montos deductivos
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' A present 54 balance replaces Total and Exento; without one they keep
                        ' their prior values before 42 is added below. A balance of 5000 and a 42
                        ' of 250 give 5250, all exempt.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If


                    'El Ajuste Alineandolo Con El Fondo De Ahorro Del Trabajador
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
    ''' Mirrors item 44 for concept 44A: it reads balance 54A and adds the same 42 Total, then adds
    ''' its exempt amount to EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    'El Saldo del Fondo De Ahorro Por sus montos deductivos
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If


                    'El Ajuste Alineandolo Con El Fondo De Ahorro Del Trabajador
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
    ''' Computes food vouchers: item 45 holds the gross amount, and 49 with EX49 carries its exempt
    ''' and taxable split. Effective days come from DNOM when it is nonzero, else DVIG, plus SEPD
    ''' and DPEND, and the exempt limit is one daily base per effective day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim DiasEfectivos As Integer

                'Calcula Dias Efectivos y Dias Extemporaneos
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior((mTRABAJADOR.Clave.Trim), mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual((mTRABAJADOR.Clave.Trim), mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                ' If DVIG and DNOM are both 0 no branch runs and DiasEfectivos stays 0. DVIG 10
                ' and DNOM 15 give 15, and adding SEPD 2 and DPEND 0 makes 17; the Integer local
                ' rounds fractional day totals.
                If (.Item("DVIG").Total <> 0) And .Item("DNOM").Total = 0 Then
                    DiasEfectivos = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasEfectivos = .Item("DNOM").Total
                ElseIf (.Item("DVIG").Total <> 0) And (.Item("DNOM").Total <> 0) Then
                    DiasEfectivos = .Item("DNOM").Total
                End If
                DiasEfectivos = DiasEfectivos + .Item("SEPD").Total + .Item("DPEND").Total

                Dim TopeExento As Double

                ' Base × 30 / 30 × days equals base × days: 100 × 17 = 1700.
                TopeExento = IIf(.Item("45").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf) * 30
                TopeExento = (TopeExento / 30) * DiasEfectivos

                .Item("45").Total = 0

                If .Item("45").Capturado Then
                    ' A captured Cap1 is taken as the amount and made wholly exempt, with no limit
                    ' applied.
                    .Item("45").Total = .Item("45").Cap1
                    ' 49 mirrors 45's amount and carries the split; 45 itself gets no Exento or
                    ' Gravado.
                    .Item("49").Total = .Item("45").Total

                    .Item("EX49").Total = .Item("45").Total

                    .Item("49").Exento = .Item("45").Total
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    ' Workers whose type starts with S use ValesDespensaSp as the rate, all others
                    ' ValesDespensaCp.
                    Dim VALEMONTO As Double

                    'CODIGO MODIFICADO DE ACUERDO AL TIPO DE DATO, DADO QUE VDB ES UN TIPO DE DATO STRING Y NO HAY DATOS NUMERICOS DESPUES DE LA POSICION 4.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        VALEMONTO = gParams02.ValesDespensaSp
                    Else
                        VALEMONTO = gParams02.ValesDespensaCp
                    End If

                    ' The amount is daily wage × days × rate: 400 × 17 × 0.1 = 680, under the 1700
                    ' limit, so all of it is exempt; 2000 would split into 1700 exempt and 300
                    ' taxable. Nothing is added to PGR1 here.
                    .Item("45").Total = mTRABAJADOR.SueldoDiario * DiasEfectivos * VALEMONTO


                    Dim ValeMontoExento As Double
                    ValeMontoExento = IIf(.Item("45").Total <= TopeExento, .Item("45").Total, TopeExento)

                    .Item("49").Total = .Item("45").Total

                    .Item("EX49").Total = ValeMontoExento

                    .Item("49").Exento = ValeMontoExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes voucher complement 45A, fully taxable and added to PGR1 whatever its Total. Period
    ''' days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so it relies on the DVAC that
    ''' p_20A_VacacionesProporcion wrote earlier in the run. Uncaptured, 45A stays at the 0 set
    ''' first.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                Dim DiasMes As Integer
                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                Dim mDiasVigenciaPeriodo, mDiasVigenciaAcumulado As Double
                ' Example: DVIG 12, DVAC 3, SEPD 2, DPEND 0, DAUS 2 and DIASO 0 give 15 period
                ' days.
                mDiasVigenciaPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasVigenciaPeriodo = mDiasVigenciaPeriodo - .Item("DAUS").Total


                mDiasVigenciaPeriodo = mDiasVigenciaPeriodo + .Item("DIASO").Total

                mDiasVigenciaAcumulado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDiasVigenciaAcumulado = mDiasVigenciaAcumulado - mANUALES.Item("DAUS").AcumuladoMensual
                mDiasVigenciaAcumulado = mDiasVigenciaAcumulado + mANUALES.Item("DIASO").AcumuladoMensual

                Dim Tope2 As Double
                ' A monthly cap of 30 daily bases, rounded to a whole amount, applied only to the
                ' Cap1 proration.
                Tope2 = IIf(.Item("45A").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf) * 30
                Tope2 = Math.Round(Tope2, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is a monthly amount prorated by period days: 1200 / 30 × 15 = 600,
                        ' below a cap of 3000. A captured Cap2 bypasses the cap.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasVigenciaPeriodo
                        'aqui se observa que falta considerar las faltas y
                        'los ausentismos en la parte proporcional de ambos conceptos, los cuales
                        'deben verse reflejados en las horas
                        If .Item("45A").Total > Tope2 Then .Item("45A").Total = Tope2

                    End If

                End If

                .Item("PGR1").Total += .Item("45A").Total

                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates savings box item 49Y: the first nonzero captured Cap, otherwise the balance of
    ''' concept 64 when it exists; with neither, Total keeps its prior value. No exempt split is set
    ''' here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If Not mSALDOS.Item("64") Is Nothing Then .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 49Z is set only from a captured Cap, the first nonzero of Cap1, Cap2 and Cap3, or 0;
    ''' uncaptured, its Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Tax for the run is delegated to CalculaISRFiniquitoIncisoC with the AplicaPagoSubs flag of
    ''' the settlement. It is Overridable, so a derived class can replace the calculation while
    ''' keeping its place in ProcesarCalculoFiniquito, after PERC, EXEN and PGR1 have been gathered.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 copies voucher amount 45 computed earlier in the run, a negative 45 giving 0; a
    ''' captured Cap1 replaces it.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Returns the savings fund as deduction 54B: the first nonzero captured Cap; otherwise
    ''' balances 54 and 54A plus twice this run's 42, less what 54B already accumulated this year.
    ''' Example: 5000 + 5000 + 2 × 250 − 3000 = 7500. Without a 54 balance, Total is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vFondoAhorroAcumulado As Double

        Try
            vFondoAhorroAcumulado = mANUALES.Item("54B").AcumuladoAnual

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
                    If Not mSALDOS.Item("54") Is Nothing Then

                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2)) - vFondoAhorroAcumulado

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues item 58, reset to 0 first. A captured Cap1 wins; otherwise nothing is
    ''' charged unless DVIG is nonzero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Para que calcule la cuota sindical normal y no se cree una nueva funcion
        Dim TopeExento As Double

        Try
            TopeExento = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)


            mCONCEPTOS.Item("58").Total = 0
            With mTRABAJADOR
                If mCONCEPTOS.Item("58").Capturado Then
                    mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' VB evaluates And before Or, so this branch fires either for category S with
                    ' a nonzero flat amount at a company outside the listed keys, or for company
                    ' 005 at any branch but 005, whatever its category or the flat amount.
                    If .CategoriaFactor.Trim = "S" And gParams02.CuotaSindicalMonto <> 0 And _
                        (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") _
                        Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                        mCONCEPTOS.Item("58").Total = gParams02.CuotaSindicalMonto
                    ' Listed companies with category S fall here: 003 pays 3% of the daily wage
                    ' per DNOM day, so 400 × 0.03 × 15 = 180, and 009 with DNOM above 0 is charged
                    ' twice the flat amount less what 58A accumulated this month. Other listed
                    ' companies get 0.
                    ElseIf .CategoriaFactor.Trim = "S" Then
                        If .ClaveCompania.Trim = "003" Then
                            mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total
                        End If

                        If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                            ' Example: a flat amount of 50 and 30 already accumulated on 58A give
                            ' 50 × 2 − 30 = 70.
                            mCONCEPTOS.Item("58").Total = gParams02.CuotaSindicalMonto * 2 - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 58A applies to companies 009 and 012, category S, with at least one DNOM day.
    ''' Uncaptured, it tops the month up to 69: with 40 already accumulated it charges 29, and at 69
    ''' or more Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                    If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                        If mCONCEPTOS.Item("58A").Capturado Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same top-up rule as 58A with a monthly figure of 5: 2 already accumulated gives a charge of
    ''' 3, and 5 or more leaves Total unchanged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                    If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                        If mCONCEPTOS.Item("58B").Capturado Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges housing insurance 66 only when credit deduction 56 is nonzero, else sets it to 0.
    ''' Uncaptured, it tops the bimonthly accumulation up to PolizaSeguroInfonavit: with a figure of
    ''' 15 and 10 accumulated it charges 5. ProcesarCalculoFiniquito calls it, like
    ''' d_56_CreditoInfonavit, only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If mANUALES.Item("66").AcumuladoBimestral < gParams02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gParams02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Item 99 is set only from a captured Cap1; otherwise its Total is left unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Counts sick-leave days DINCAP as absence rows of type I, one per row. The window is the
    ''' cut-off dates when TipoCorteIncapacidades is A, otherwise the period dates. It is
    ''' Overridable so a derived class can change the count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim FechaInicial As Date  'Fecha Inicial De Consulta De Incidencias 
            Dim FechaFinal As Date 'Fecha Final De Consulta De Incidencias 
            Dim dtAusentismos As DataTable
            Dim dRowsAusentismos As DataRow()
            Dim AusentismosInjustificados As String
            Dim Faltas As Integer = 0


            With mCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    'Incapacidad EG
                    If gParams02.TipoCorteIncapacidades = "A" Then 'abierto por baja
                        FechaInicial = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If


                    ' If the last movement date lies inside the window, counting starts there
                    ' instead, so days before that movement are not counted.
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If


                    dtAusentismos = mTRABAJADOR.GetAusentismos
                    If Not dtAusentismos Is Nothing Then
                        AusentismosInjustificados = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") &
                            "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") &
                            "#) AND (tipo_ausentismo IN ('I'))"

                        dRowsAusentismos = dtAusentismos.Select(AusentismosInjustificados)
                        Faltas = dRowsAusentismos.Length
                    End If

                    .Item("DINCAP").Total = Faltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF from a captured Cap1, or, when PagoVigencia is NO, from the number of gdtFALTAS
    ''' rows whose cve146 equals the worker's key; both Cap1 and Total get that count. With any
    ''' other PagoVigencia an uncaptured DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim FechaInicial As Date  'Fecha Inicial De Consulta De Incidencias 
            Dim FechaFinal As Date 'Fecha Final De Consulta De Incidencias 
            Dim Faltas As Integer = 0

            With mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gParams02.PagoVigencia = "NO" Then
                    '"Ausentismos: Faltas"
                    If gParams02.TipoCorteAusentismo = "A" Then 'abierto por baja
                        FechaInicial = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim strSQL As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                    Faltas = MOD_TABLAS.gdtFALTAS.Select(strSQL).Length
                    ' Payroll type 1 counts at most 6 days: 8 matching rows give 6.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then Faltas = 6

                    .Item("DIASF").Cap1 = Faltas
                    .Item("DIASF").Total = Faltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days DVIG net of vacation days DVAC, floored at 0; a nonzero Cap1 or a capture
    ''' wins. With PagoConfianza, for workers other than SA when mPERIODO.IsMesFin is set, a period
    ''' of 15 or more days with more than 15 worked days is held to 15: 16 worked and 3 vacation
    ''' days give 12, while 10 worked and 3 vacation days give 7.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    If gParams02.PagoConfianza Then

                        If Not (mTRABAJADOR.TipoTrabajador.Trim = "SA") And mPERIODO.IsMesFin Then
                            ' The hold at 15 applies only when the period has at least 15 days and
                            ' the worker has more than 15; otherwise worked days minus DVAC are
                            ' used.
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total  'Dias de Vigencia
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total  'Dias de Vigencia
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total  'Dias de Vigencia
                        End If

                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total  'Dias de Vigencia
                    End If
                End If

                ' Floor at 0: 2 worked days with 3 vacation days give 0 rather than −1.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates, stores
    ''' the count in DAUS and subtracts it from DVIG, floored at 0. It has to run after DVIG is set:
    ''' DVIG 15 with 4 absences leaves 11. With no absence table, DAUS becomes 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Ausentismos As Integer
        Dim AusentismosInjustificados As String
        Dim dtAusentismos As DataTable

        Dim Month_Act_Final As Integer
        Dim Year_Act_Final As Integer

        Dim Month_Ant_Anterior As Integer
        Dim Year_Ant_Anterior As Integer

        Try
            With mPERIODO
                Month_Act_Final = .FechaCorteFinal.Month.ToString
                Year_Act_Final = .FechaCorteFinal.Year.ToString
                Month_Ant_Anterior = Month_Act_Final - 1
                Year_Ant_Anterior = Year_Act_Final
                If Month_Ant_Anterior <= 0 Then Month_Ant_Anterior = 12 : Year_Ant_Anterior -= 1

                Dim mDia As Date
                Dim mDiaf As Date

                mDia = "23" & "/" & Month_Ant_Anterior & "/" & Year_Ant_Anterior
                mDiaf = "22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                'Calcula Ausentismos
                dtAusentismos = mTRABAJADOR.GetAusentismos
                If Not dtAusentismos Is Nothing Then
                    AusentismosInjustificados = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") &
                        "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") &
                                "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                    Dim dRowsAusentismos As DataRow()
                    dRowsAusentismos = dtAusentismos.Select(AusentismosInjustificados)
                    Ausentismos = dRowsAusentismos.Length
                End If

                mCONCEPTOS.Item("DAUS").Total = 0

                mCONCEPTOS.Item("DAUS").Total = Ausentismos
                ' DVIG is reduced in place, so a second call in the same run subtracts the
                ' absences again.
                mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

                'Revisa DiasVigencia
                If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    'Total de Nomina en Efectivo
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds net pay TOTA = PERC − DEDU to a whole amount and books the difference in REDO,
        ' then adds REDO to DEDU so that PERC − DEDU equals the rounded TOTA. Example: 10234.56
        ' rounds to 10235, REDO is −0.44 and DEDU drops by 0.44.
        Dim Total As Double
        Dim Rounded As Double
        Dim Redondeo As Double
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                'Redondeo
                Total = .Item("TOTA").Total
                ' Math.Round with no mode rounds halves to even, so 10234.50 gives 10234 and a
                ' REDO of 0.50.
                Rounded = Math.Round(Total, 0)
                Redondeo = Total - Rounded
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = Rounded


                'TOTA= PERCEPCIONES - DEDUCCIONES
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exemptions for the indemnity items are delegated to EXENTOS_INDEMNIZACION_G_;
    ''' ProcesarCalculoFiniquito calls this once items 32, 32A, 32B and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs one worker's termination calculation in a fixed order on the shared concept collection:
    ''' day counts, earnings, grouping of earnings and taxable amounts, balances and deductions,
    ''' taxes, other deductions, provisions and final totals. Moving a call can change results,
    ''' since many steps read concepts that earlier steps wrote.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)


        Try
            'Calculos Inciso "D" Reglamento Fiscal del ISR Retencion de ISR
            '"D) Sueldos Y Salarios Conceptos Similares"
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
            ' c_DVAC_DiasDeVacaciones runs before c_DVIG_DiasTrabajados, the order that lets
            ' worked days exclude vacation days; p_20A_VacacionesProporcion later overwrites DVAC
            ' with the settlement's vacation days.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day count SEPD is computed only for weekly periods whose payroll type is
            ' not 6; otherwise SEPD keeps its existing value, which p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_ still add to their day counts.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                'Determinacion los dias domingo para la prima dominical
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
            ' The earnings steps that add to PGR1 do so as they run, all before
            ' c_PGR1_PERCEPCION_GRAVADA_ further down.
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
            ' 20A comes before 20B and 21 because it sets DVAC and seeds 21's Cap1 and Capturado,
            ' which decide the path p_21_PRIMA_VACACIONAL_FIN_ takes.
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
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs once items 32, 32A, 32B and 33 hold their final Totals for this run.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B runs before 41C, which adds its own amount into 40B's Total after 40B has
            ' already posted to PGR1.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 45 precedes 45A and, much later, d_53_VALES_DESPENSA_FIN, which copies 45's amount
            ' into deduction 53.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Se atrevio un concepto aqui por que no estaba dentro del corte y aumentaba el infonavit
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Asigna Percepciones de Tabla de Percepciones
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ESTO ES PARA ESE ERROR DE CENTAVOS                       

            'Agrupa las percepciones 
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Concepto diferente que indica el total de exentos
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Concepto diferente que indica el total de gravados
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Asigna Saldos, Prestamos y Deducciones de tabla de deducciones
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'Calcula Impuestos
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Credit deduction 56 and, below, insurance 66 are computed only when DVIG is
            ' positive; otherwise both keep their earlier values. d_66_SEGURO_VIVIENDA_FIN_ also
            ' reads 56's Total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' For company 009 the union dues read 58A's monthly accumulation from mANUALES, not
            ' the 58A computed on the next line.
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

            'Provisiones
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is grouped again after the provisions, just before DEDU and the final net
            ' steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Each step catches its own errors and carries on. An error that reaches this point
            ' (or that a step passes on, as p_01_Sueldo does) stops all the steps that follow and
            ' is passed on to CLS_FINIQUITO, which then saves nothing of the run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no operand rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Sub


End Class
