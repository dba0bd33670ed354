' Computes a worker's final settlement by filling concept records in one shared collection keyed
' by concept code. It covers overtime and rest-day pay, proportional vacation and year-end bonus,
' severance and seniority payments, grocery vouchers, income tax, several deductions and the net
' amount. ProcesarCalculoFiniquito drives the run in a fixed order: day counters, perceptions,
' perception totals, deductions and tax, then final totals. Each step can therefore read Total,
' Exento, Cap and accumulated fields that earlier steps stored. Exemption limits come from the
' daily UMA and minimum-wage values in gPARAMS02, and several perceptions add their taxable part
' into the running PGR1 total.
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

''' <summary>
''' Settlement formulas for CLS_MELVIZO. Each concept is looked up in mCONCEPTOS by its code.
''' Capturado marks a manual capture whose inputs are Cap1 to Cap3, and results go to Total, Exento
''' and Gravado. The functions declare no return type and return Nothing; their only effect is on
''' the collections passed in.
''' </summary>
Public Class CLS_MELVIZO_fin
    Inherits CLS_MELVIZO

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Prices double-time hours (10), triple-time hours (11) and concepts 17 and 18, which are paid
    ''' at twice the daily salary per day. Each amount is split into exempt and taxable parts under
    ''' one shared limit. The exempt parts go to EX10, EX17 and EX18, so each later concept can
    ''' subtract what the earlier ones already used. Taxable parts are added to PGR1, which is read
    ''' as it stands and is not reset here.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADOR = mTRABAJADOR
                Dim Hrs_Art_37, Hrs_Art_39_1Dgls, Hrs_Art_39_2Dgls, Hrs_Art_39_3Dgls As Double
                Dim GravaUma As Double = 0

                ' Only 10, 11 and EX10 are reset. Concepts 17, 18, EX17 and EX18 keep any earlier
                ' value when their branch does not assign them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'Validando los dias de horas extras gravadas al doble

                Dim Hrs_Doble As Integer
                ' Cap1 of concept 10 is the hour count. Fewer than 9 hours gives a factor of 1,
                ' otherwise 2, and the same factor also scales the limits for 17 and 18. Example:
                ' 6 hours gives 1 and 9 hours gives 2.
                Hrs_Doble = IIf(.Item("10").Cap1 < 9, 1, 2)

                'EXENTO
                If .Item("10").Capturado Then
                    ' Not binds to the comparison before And, so this reads as Cap1 nonzero and
                    ' Cap2 zero. Cap1 is hours at twice the hourly rate, where the hourly rate is
                    ' the daily salary over 8. Example: a salary of 400 and 6 hours give 50 × 2 ×
                    ' 6 = 600. If both fields or neither are set, Total stays at the zero assigned
                    ' above.
                    If Not .Item("10").Cap1 = 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (TRAB.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    ' Cap1 zero with Cap2 nonzero means the amount itself was captured.
                    If .Item("10").Cap1 = 0 And Not .Item("10").Cap2 = 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The limit is five daily units times Hrs_Doble, using the UMA when the
                    ' concept is flagged Exento_UMA and the minimum wage otherwise. Example: a
                    ' daily unit of 100 with Hrs_Doble 1 gives a limit of 500.
                    GravaUma = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Hrs_Doble
                    ' A worker earning no more than the minimum wage has the whole amount exempt,
                    ' and this branch adds nothing to PGR1.
                    If TRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= GravaUma Then
                        .Item("EX10").Total = (.Item("10").Total / 2)
                        .Item("PGR1").Total += (.Item("10").Total / 2)
                        .Item("10").Exento = (.Item("10").Total / 2)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' When half exceeds the limit, only the limit is exempt and the rest is
                        ' taxable. Example: a total of 1400 with a limit of 500 gives Exento 500,
                        ' Gravado 900, and adds 900 to PGR1.
                        .Item("EX10").Total = GravaUma
                        .Item("PGR1").Total += (.Item("10").Total - GravaUma)
                        .Item("10").Exento = GravaUma
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If


                If .Item("11").Capturado Then
                    ' Triple time is the hourly rate (daily salary over 8) times 3 for each hour
                    ' in Cap1. It is fully taxable and added to PGR1; Cap2 is not read for this
                    ' concept.
                    .Item("11").Total = (TRAB.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'DOMINICALES

                'EXENTO
                If .Item("17").Capturado Then
                    ' Cap1 counts days paid at twice the full daily salary, and Cap2 is a direct
                    ' amount. Total is not reset beforehand, so when neither or both are set the
                    ' previous Total is the one split below.
                    If Not .Item("17").Cap1 = 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = TRAB.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And Not .Item("17").Cap2 = 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The limit uses this concept's own Exento_UMA flag but is still scaled by
                    ' concept 10's Hrs_Doble.
                    GravaUma = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Hrs_Doble
                    If TRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= GravaUma Then
                        .Item("EX17").Total = (.Item("17").Total / 2)
                        .Item("PGR1").Total += (.Item("17").Total / 2)
                        .Item("17").Exento = (.Item("17").Total / 2)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt part is whatever room concept 10 left under the limit, and
                        ' the remainder of the amount goes to PGR1.
                        .Item("EX17").Total = GravaUma - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = GravaUma - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                If .Item("18").Capturado Then
                    If Not .Item("18").Cap1 = 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = TRAB.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And Not .Item("18").Cap2 = 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    GravaUma = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Hrs_Doble
                    If TRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 shares the same limit with both earlier exemptions, EX10 and
                        ' EX17.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= GravaUma Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = GravaUma - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = GravaUma - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Floors EX18.Total at zero when EX10 and EX17 already use up the limit.
                        ' The Exento and Gravado fields of 18 are not adjusted here.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0

                    End If
                End If


            End With


        Catch ex As Exception
            ' The error is shown to the user and swallowed, so the settlement run continues with
            ' whatever was written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays proportional vacation (20A). A captured entry takes Cap1 as an amount, or else Cap2 as
    ''' days times the daily salary. Otherwise the yearly vacation entitlement is prorated over the
    ''' days since the last hire anniversary. Either way the amount is fully taxable and added to
    ''' PGR1. Inside the nested With blocks, .Item refers to mCONCEPTOS, the innermost one.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1
                        Else
                            If .Item("20A").Cap2 <> 0 Then
                                .Item("20A").Total = .Item("20A").Cap2 * mTRABAJADOR.SueldoDiario
                            Else
                                .Item("20A").Total = 0
                            End If
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else

                        'Calculando los dias de ultimo aniversario
                        Dim dtUltAniv As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        ' fnUltimoAniversario works from today's date. When the leave date falls
                        ' before that anniversary, the anniversary is moved back one year to the
                        ' one preceding the leave.
                        If mTRABAJADOR.FechaBaja < dtUltAniv Then
                            dtUltAniv = DateAdd(DateInterval.Year, -1, dtUltAniv)
                        End If
                        ' The day count is inclusive: anniversary to leave date, plus 1. Leaving
                        ' on the anniversary itself therefore counts as one day.
                        Dim DiasAniversarioActual As Integer = DateDiff(DateInterval.Day, dtUltAniv, mFINIQUITO.FechaBaja) + 1
                        Dim DiasVacacProp, ImporteVacProp, ImportePrima As Double
                        ' Example: an entitlement of 12 days and 73 days elapsed give 12 / 365 ×
                        ' 73 = 2.4 days. With a daily salary of 400, the amount is 960.
                        DiasVacacProp = (mTRABAJADOR.PrestacionVacaciones / 365) * DiasAniversarioActual
                        ImporteVacProp = DiasVacacProp * mTRABAJADOR.SueldoDiario
                        Dim SueldoXDia As Double = .Item("20A").Total
                        ImportePrima = (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        ' Cap1 is overwritten with the computed days, so that figure stays with
                        ' the concept.
                        .Item("20A").Cap1 = DiasVacacProp
                        .Item("20A").Total = ImporteVacProp
                        .Item("PGR1").Total += ImporteVacProp
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If


                Catch ex As Exception
                    MessageBox.Show("CLS_MELVIZO_fin.p_20A_VACACIONES_prop_ : " + ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance (20B) as days times the daily salary, fully taxable.
    ''' The days come from Cap1 when captured. Otherwise, when the settlement's PagaVac is "SI",
    ''' they come from the first gdtVACACIONESSALDOS row for the worker's key, read from SALDO,
    ''' PRESTACION and DURACION. This concept adds nothing to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim iDiasPagar, iAniversario, iDias As Integer

                iDiasPagar = 0
                iAniversario = 0
                iDias = 0

                'SALDO DE VACACIONES - SI ES SIETE DIAS
                If .Item("20B").Capturado Then
                    iDiasPagar = .Item("20B").Cap1
                Else
                    ' The comparison is exact and case-sensitive, so any other value leaves the
                    ' balance at zero.
                    If mFINIQUITO.PagaVac = "SI" Then
                        Dim pRow As DataRow() = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If pRow.Length > 0 Then
                            iDiasPagar = pRow(0)("SALDO")
                            iAniversario = pRow(0)("PRESTACION")
                            iDias = pRow(0)("DURACION")
                            .Item("20B").Cap1 = iDiasPagar
                            .Item("20B").Cap2 = iAniversario
                            .Item("20B").Cap3 = iDias
                        End If
                    End If
                End If
                ' The Cap fields are rewritten from the locals on every path. A captured entry
                ' keeps Cap1 but gets Cap2 and Cap3 set to zero, and with no matching row all
                ' three become zero.
                .Item("20B").Cap1 = iDiasPagar
                .Item("20B").Cap2 = iAniversario
                .Item("20B").Cap3 = iDias

                .Item("20B").Total = iDiasPagar * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus (30). A captured entry takes Cap1, or Cap2 when
    ''' Cap1 is zero, as the amount. Otherwise bonus days accrue over the days of the year worked,
    ''' net of absences and incapacities. The amount is then split against a yearly exemption of 30
    ''' daily units, reduced by what is already exempt in the year (EX30 in mANUALES). Nothing is
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADOR = mTRABAJADOR

                Dim dtInicial As Date
                Dim iTotalDias As Integer
                Dim dAguinaldoxDia, dAguinaldoProp, GravUma As Double

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else

                    ' Accrual runs from 1 January of the leave date's year, or from the hire date if
                    ' that is later. Day and month are both 1, so the string reads the same under
                    ' day-first or month-first settings.
                    dtInicial = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= dtInicial Then
                        dtInicial = mFINIQUITO.FechaIngreso
                    End If

                    Dim DiasAusen, DiasInc, DiasAguinaldo As Integer
                    Dim tblAus As DataTable
                    Dim strfilter As String
                    DiasAusen = 0
                    DiasInc = 0
                    tblAus = TRAB.GetAusentismos()
                    If Not tblAus Is Nothing Then

                        ' DataTable expressions read date literals between # signs as
                        ' month/day/year regardless of culture, which is why MM/dd/yyyy is used.
                        ' Only absence types F, P, X and S reduce the bonus days.
                        strfilter = "(fecha_ausentismo>=#" & Format(dtInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        DiasAusen = tblAus.Select(strfilter).Length
                    End If

                    ' Incapacity rows for this worker are counted over the same range, one day per
                    ' row.
                    If gdtINCAPACIDADES Is Nothing = False Then
                        strfilter = "(CLAVE_TRABAJADOR = '" & TRAB.Clave & "') and (fecha>='" & Format(dtInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        DiasInc = gdtINCAPACIDADES.Select(strfilter).Length
                    End If

                    ' The inclusive day count has absences and incapacities subtracted. Example:
                    ' 146 days with 6 absences leave 140 days, and an entitlement of 15 gives 15 /
                    ' 365 × 140 ≈ 5.753 days. At 400 a day the bonus is about 2301.37.
                    DiasAguinaldo = DateDiff(DateInterval.Day, dtInicial, mFINIQUITO.FechaBaja) + 1
                    DiasAguinaldo -= (DiasAusen + DiasInc)
                    dAguinaldoxDia = TRAB.PrestacionAguinaldo / 365
                    iTotalDias = DiasAguinaldo
                    dAguinaldoProp = dAguinaldoxDia * (iTotalDias) * TRAB.SueldoDiario

                    ' Cap1 keeps the bonus in days and Total keeps the amount.
                    .Item("30").Cap1 = dAguinaldoxDia * (iTotalDias)
                    .Item("30").Total = dAguinaldoProp
                End If

                ' The year's remaining exemption room is 30 daily units less what is already
                ' exempt in the year, floored at zero. Example: a unit of 100 gives 3000, and with
                ' 1000 already exempt the room is 2000.
                GravUma = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                GravUma -= mANUALES.Item("EX30").AcumuladoAnual
                GravUma = IIf(GravUma <= 0, 0, GravUma)

                ' With room of 2000 and a bonus of 2301.37, EX30 and Exento are 2000 and Gravado
                ' is 301.37. A bonus within the room is fully exempt, and with no room left it is
                ' fully taxable.
                If .Item("30").Total > GravUma And GravUma > 0 Then
                    .Item("EX30").Total = GravUma
                    .Item("30").Exento = GravUma
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= GravUma And GravUma > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf GravUma = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the retirement gratuity (32). A captured entry reads Cap1 as days at the daily salary,
    ''' or else Cap2 as an amount. Otherwise the first nonzero of the settlement's amount, months
    ''' (30 days each) or days is used, and Cap1 is set to the equivalent days. When all three are
    ''' zero the concept is left untouched. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32").Capturado Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Example: an amount of 12000 with a salary of 400 stores Cap1 = 30 days.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Example: 3 months become 90 days, which is 36000 at 400 a day.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same rules as p_32_GRATIFICACION_RETIRO_, but is fed by the settlement's
    ''' seniority amount, months and days instead of its indemnity fields.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33). The daily base is the salary, capped at twice the UMA
    ''' or the minimum wage, as chosen by AplicaUma. A captured Cap1 counts days at that base, and
    ''' Cap2 is an amount. Otherwise Total is base × PrimaAntiguedad × Antiguedad. Example: a salary
    ''' of 600 with a unit of 200 is capped at 400, so 12 days and 5 years give 400 × 12 × 5 =
    ''' 24000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim iAux As Double

                'Si la prima de antiguedad se calcula sobre la UMA o SMG
                iAux = IIf(.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The cap applies only when the salary exceeds twice the unit. At exactly
                        ' twice, both choices give the same figure.
                        If mTRABAJADOR.SueldoDiario > iAux * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (iAux * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > iAux * 2 Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = iAux * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) for the settlement. The amount is a captured Cap1, or a
    ''' percentage of a base that depends on worker type, capped by a limit. It is then rounded to
    ''' whole units. The part within the limit is exempt and recorded in EX49, and the rest is
    ''' taxable.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Base_Diaria As Double = 0
                Dim Exclusion_45 As Double = 0.07
                Dim SalarioXExc As Double = 0

                ' Base_Diaria is a day count: the sum of worked, vacation and pending days.
                Base_Diaria = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                ' Replaces the initial 0.07 with the daily UMA or minimum wage.
                Exclusion_45 = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                SalarioXExc = Exclusion_45 * 30 ' DIAS DE QUINCENA
                ' Math.Round without further arguments rounds to the nearest integer, and a half
                ' goes to the even neighbour. Example: a unit of 100.25 gives 3007.5, which rounds
                ' to 3008.
                SalarioXExc = Math.Round(SalarioXExc)

                Dim Porcentaje_Vales_Despensa, Acumulado_Vales_Despensa As Double
                ' When captured, Cap1 is the voucher amount and is not capped. The default limit
                ' of 30 units still decides the exempt split.
                If .Item("45").Capturado Then
                    Acumulado_Vales_Despensa = .Item("45").Cap1
                Else
                    ' For worker types whose trimmed code starts with "S", the amount is
                    ' ValesDespensaSc times the day count, limited to 15.2 units, rounded.
                    ' Example: a rate of 50 over 15 days gives 750, and a unit of 100 gives a
                    ' limit of 1520, so 750 stands. Other types get ValesDespensaCp times the sum
                    ' of concepts 01, 20 and 05, limited to 11 times the day count.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Porcentaje_Vales_Despensa = gPARAMS02.ValesDespensaSc
                        Acumulado_Vales_Despensa = Porcentaje_Vales_Despensa * Base_Diaria
                        SalarioXExc = Exclusion_45 * 15.2 ' DIAS DE QUINCENA
                        SalarioXExc = Math.Round(SalarioXExc)
                    Else
                        Porcentaje_Vales_Despensa = gPARAMS02.ValesDespensaCp
                        Acumulado_Vales_Despensa = (.Item("01").Total + .Item("20").Total + .Item("05").Total) * Porcentaje_Vales_Despensa
                        SalarioXExc = 11 * Base_Diaria
                    End If
                    Acumulado_Vales_Despensa = IIf(Acumulado_Vales_Despensa <= (SalarioXExc), Acumulado_Vales_Despensa, SalarioXExc)
                End If

                'Redondeo de percepcion
                Dim Decim As Double = Acumulado_Vales_Despensa - Decimal.Truncate(Acumulado_Vales_Despensa)
                ' Rounds up only strictly above a half, so 1234.51 becomes 1235 and 1234.5 stays
                ' 1234. Decimal.Truncate drops the fraction after the Double is converted to
                ' Decimal implicitly.
                If Decim > 0.5 Then
                    Acumulado_Vales_Despensa = Decimal.Truncate(Acumulado_Vales_Despensa) + 1
                Else
                    Acumulado_Vales_Despensa = Decimal.Truncate(Acumulado_Vales_Despensa)
                End If
                .Item("45").Total = Acumulado_Vales_Despensa

                ' The exempt part is the whole amount when it is within the limit, and the limit
                ' otherwise; the difference is taxable.
                Dim ValesEXENTOS As Double = IIf(Acumulado_Vales_Despensa <= (SalarioXExc), .Item("45").Total, SalarioXExc)
                .Item("EX49").Total = ValesEXENTOS
                .Item("45").Exento = ValesEXENTOS
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & mTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles the exchange-rate difference (70). A captured Cap1 becomes the amount, otherwise the
    ''' existing Total is kept. The whole amount is taxable and added to PGR1, and each call adds it
    ''' again.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If

                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates concept 51 tax for the settlement to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC.
    ''' ProcesarCalculoFiniquito calls this method rather than d_51_ISPT_, passing AplicaPagoSubs
    ''' from the settlement record.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes monthly-projected income tax (51) with the 113 and 115 tables. PGR1 is projected to
    ''' a 30.4166-day month over the days paid. The tax and credit for that monthly base are scaled
    ''' back to the days paid, and amounts from earlier periods of the month (monthly accumulations
    ''' in mANUALES) are subtracted. Tax less credit goes to 51 when it is positive. A captured 51
    ''' or 51A skips the calculation.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim BAsegravable As Double
                    Dim P_PeriodoPago As Double = 30

                    'VERIFICAR SI SE ESTA CAPTURANDO ISPT
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        End If
                    Else


                        If .Item("51A").Capturado Then
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            End If
                        Else
                            Dim _dias_laborados_pdp As Double = 0
                            ' Days in this period are the worked, vacation and pending day counts.
                            _dias_laborados_pdp = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                            Dim _dias_laborados_anterior As Double = 0
                            _dias_laborados_anterior = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                            ' In the first period of a month only this period counts, while later
                            ' periods add the month's accumulated income and days. Example: PGR1
                            ' of 6000 over 15 days is 400 a day, or 12166.64 for the month. With
                            ' no days, the raw total is used as the base.
                            If mPERIODO.IsMesInicio Then
                                If _dias_laborados_pdp > 0 Then
                                    BAsegravable = ((.Item("PGR1").Total / _dias_laborados_pdp) * 30.4166)
                                Else
                                    BAsegravable = .Item("PGR1").Total
                                End If

                            Else
                                If (_dias_laborados_pdp + _dias_laborados_anterior) > 0 Then
                                    BAsegravable = ((.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (_dias_laborados_pdp + _dias_laborados_anterior)) * 30.4166
                                Else
                                    BAsegravable = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual)
                                End If
                            End If

                            ' A manual PGR1 in Cap1, Cap2 or Cap3, taking the first nonzero,
                            ' replaces the total. The base is then recomputed from this period's
                            ' days only, even mid-month.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                BAsegravable = IIf(_dias_laborados_pdp > 0, (.Item("PGR1").Total / _dias_laborados_pdp) * 30.4166, .Item("PGR1").Total)
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                BAsegravable = IIf(_dias_laborados_pdp > 0, (.Item("PGR1").Total / _dias_laborados_pdp) * 30.4166, .Item("PGR1").Total)
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                BAsegravable = IIf(_dias_laborados_pdp > 0, (.Item("PGR1").Total / _dias_laborados_pdp) * 30.4166, .Item("PGR1").Total)
                            End If

                            Dim tablaDer113, tablaDer115 As CLS_TABLAS_IMPUESTOS
                            ' Both tables are looked up with the same monthly base: 113 supplies
                            ' the tax bracket and 115 the credit row.
                            tablaDer113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BAsegravable)
                            tablaDer115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BAsegravable)
                            Dim LimInf, CuotaFija, TasaIsr, ImpIsr, ISPT_Causado, ISPT_Acreditable, ISPT_Causado_ant, ISPT_Acreditable_ant As Double


                            'ART 113--------------------------------------------------------
                            LimInf = tablaDer113.LimiteInferior
                            CuotaFija = tablaDer113.CuotaFija
                            TasaIsr = tablaDer113.Excedente / 100

                            'Calculando los Impuestos
                            ImpIsr = (BAsegravable - LimInf) * TasaIsr + CuotaFija

                            ' The bracket formula is the excess over the lower limit times the
                            ' rate, plus the fixed fee. Example: a row with lower limit 10000, fee
                            ' 1000 and rate 20 percent gives 1433.33 for a base of 12166.64. Over
                            ' 15 days paid that becomes 1433.33 / 30.4166 × 15 ≈ 706.85.
                            If mPERIODO.IsMesInicio Then
                                If _dias_laborados_pdp > 0 Then
                                    ImpIsr = (ImpIsr / 30.4166) * _dias_laborados_pdp
                                End If
                                .Item("IMP1").Total = ImpIsr
                            Else
                                If (_dias_laborados_pdp + _dias_laborados_anterior) > 0 Then
                                    ImpIsr = (ImpIsr / 30.4166) * (_dias_laborados_pdp + _dias_laborados_anterior)
                                End If
                                ' Later in the month, IMP1 holds only the increment over tax
                                ' already computed for earlier periods, so it can be negative.
                                .Item("IMP1").Total = ImpIsr - mANUALES.Item("IMP1").AcumuladoMensual
                            End If

                            ISPT_Causado = ImpIsr

                            'Credito al Salario
                            ISPT_Acreditable = 0

                            ' The credit is the fixed fee of the 115 row, prorated and reduced by
                            ' earlier credit in the same way as the tax.
                            ISPT_Acreditable = tablaDer115.CuotaFija
                            If mPERIODO.IsMesInicio Then
                                If _dias_laborados_pdp > 0 Then
                                    ISPT_Acreditable = (ISPT_Acreditable / 30.4166) * _dias_laborados_pdp
                                End If
                                .Item("CRED").Total = ISPT_Acreditable
                            Else
                                If (_dias_laborados_pdp + _dias_laborados_anterior) > 0 Then
                                    ISPT_Acreditable = (ISPT_Acreditable / 30.4166) * (_dias_laborados_pdp + _dias_laborados_anterior)
                                End If
                                .Item("CRED").Total = ISPT_Acreditable - mANUALES.Item("CRED").AcumuladoMensual
                            End If

                            ' Crédito al salario opción a mano.
                            If .Item("CRED").Cap1 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            ElseIf .Item("CRED").Cap2 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap2
                            ElseIf .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If

                            ' This is the net withholding. A credit larger than the tax leaves 51
                            ' at zero, and 51A is cleared in both cases.
                            Dim isrRetener As Double = .Item("IMP1").Total - .Item("CRED").Total

                            If isrRetener > 0 Then
                                .Item("51").Total = isrRetener
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If


                            ' In a month-end period, the days paid in the month are recounted from
                            ' this period plus the month's accumulations. Worked, SEPD, pending
                            ' and vacation days are added, and absences and the absolute value of
                            ' incapacity days are subtracted.
                            If mPERIODO.IsMesFin Then
                                Dim FinMesDEL, Dias_Laborados As Double
                                ' This is the number of calendar days in the month containing the
                                ' period start, used below to prorate the credit.
                                Dim CantidadFinMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim tmpDias_Del_Real_Mes As Double = 0

                                #Region "CALCULO DEL FINMES DEL REAL DEL MES"
                                'DEL INICIO DEL PERIODO AL FIN DEL MES REAL
                                tmpDias_Del_Real_Mes = 0

                                tmpDias_Del_Real_Mes += (.Item("DVIG").Total +
                                                     .Item("SEPD").Total +
                                                     .Item("DPEND").Total +
                                                      .Item("DVAC").Total)

                                tmpDias_Del_Real_Mes -= (.Item("DAUS").Total +
                                                     IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                                #End Region

                                #Region "CALCULO DEL FINMES DEL ACUMULADO ANTERIOR"

                                ' FIN - I N I C I O
                                'ACUMULADO PREVIO
                                tmpDias_Del_Real_Mes += (mANUALES.Item("DVIG").AcumuladoMensual +
                                                     mANUALES.Item("SEPD").AcumuladoMensual +
                                                     mANUALES.Item("DPEND").AcumuladoMensual +
                                                      mANUALES.Item("DVAC").AcumuladoMensual)

                                tmpDias_Del_Real_Mes -= (mANUALES.Item("DAUS").AcumuladoMensual +
                                                     IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                Dias_Laborados = tmpDias_Del_Real_Mes
                                #End Region

                                ' A negative IMP1 at month end means earlier periods computed more
                                ' tax than the whole month requires. With Aplica_Dev_ISR, the
                                ' excess goes to 800 and 51A gets the credit prorated over the
                                ' days paid, as a negative value. Example: a credit of 300, a
                                ' 30-day month and 20 days paid give 51A = -200. With no
                                ' perceptions, IMP1, CRED and 800 are cleared.
                                If (mTRABAJADOR.Aplica_Dev_ISR) And (.Item("IMP1").Total < 0) Then
                                    .Item("800").Total = (.Item("IMP1").Total) * (-1)
                                    .Item("51").Total = 0
                                    .Item("51A").Total = ((.Item("CRED").Total / CantidadFinMes) * Dias_Laborados) * -1
                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf ((mTRABAJADOR.Aplica_Dev_ISR = False) And (.Item("IMP1").Total < 0)) Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If
                            End If
                        End If
                    End If

                    ' A captured IMP1 is applied last, on every path. It replaces IMP1 but does
                    ' not recompute 51 or 51A from it.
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Taxes the taxable part of the year-end bonus (30) and of concept 21 when their Reglamento
    ''' field is 86. For each, one 365th of the taxable part times 30.4 is added to a monthly salary
    ''' base (daily salary times the days in the period's month). The tax increase this causes,
    ''' divided by that monthly share, gives a rate applied to the whole taxable part. The two
    ''' results are summed into 51B. Separate CLS_IMPUESTOS instances keep the tax on the base alone
    ''' available for both differences.
    ''' </summary>
    Public Overrides Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim _handler_fin20_ant As New CLS_IMPUESTOS()
        Dim _handler_fin20_act As New CLS_IMPUESTOS()
        Dim _handler_fin20_act_ind As New CLS_IMPUESTOS()
        Try

            With mCONCEPTOS
                Dim _dias_periodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim _base As Double = mTRABAJADOR.SueldoDiario * _dias_periodo

                Dim Impuesto_20_Dias_ant, Antigu1_ant, Base1_ant, BaseX_ant As Double
                Dim Impuesto_20_Dias_act, Antigu1_act, Base1_act, BaseX_act As Double
                Dim Antigu1 As Double
                Dim Isr_Salarios1, Isr_Salarios2, Antigu2 As Double
                Dim Isr_21, Isr_30 As Double


                'LLAMADA A ARTICULO 113
                _handler_fin20_ant.CalculoReglamento113_((_base))
                If .Item("30").Reglamento = 86 Then

                    'GRATIFICACION DE RETIRO ART 86.Aguinaldo
                    Antigu1_ant = .Item("30").Total - .Item("EX30").Total

                    ' Example: a taxable part of 3650 gives a monthly share of 3650 / 365 × 30.4 =
                    ' 304. If adding 304 raises the tax by 60.8, the rate is 0.2 and the tax on
                    ' the bonus is 730.
                    Antigu2 = Antigu1_ant / 365 * 30.4

                    Antigu1_act = _base + Antigu2
                    'LLAMADA A ARTICULO 113
                    _handler_fin20_act.CalculoReglamento113_((Antigu1_act))
                    Isr_30 = _handler_fin20_act.ISPT - _handler_fin20_ant.ISPT
                    ' A zero share, meaning nothing taxable, gives no tax and avoids the division.
                    If Antigu2 <> 0 Then
                        BaseX_ant = Isr_30 / Antigu2
                        Isr_Salarios1 = Antigu1_ant * BaseX_ant
                    Else
                        Isr_Salarios1 = 0
                    End If
                Else
                    Isr_Salarios1 = 0
                End If

                'INDEMNIZACION
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 takes its exempt part from EX21 and uses its own handler, so the
                    ' bonus result above is not overwritten.
                    Antigu1_ant = .Item("21").Total - .Item("EX21").Total

                    Antigu2 = Antigu1_ant / 365 * 30.4

                    Antigu1_act = _base + Antigu2
                    'LLAMADA A ARTICULO 113
                    _handler_fin20_act_ind.CalculoReglamento113_((Antigu1_act))
                    Isr_21 = _handler_fin20_act_ind.ISPT - _handler_fin20_ant.ISPT

                    If Antigu2 <> 0 Then
                        BaseX_ant = Isr_21 / Antigu2
                        Isr_Salarios2 = Antigu1_ant * BaseX_ant
                    Else
                        Isr_Salarios2 = 0
                    End If

                Else
                    Isr_Salarios2 = 0
                End If

                .Item("51B").Total = Isr_Salarios1 + Isr_Salarios2

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the effective tax rate of a month's salary to PGR3 and stores the result in 51C.
    ''' That rate is the tax on daily salary times days in the month, divided by that base. Example:
    ''' a base of 12000 with tax of 1200 gives 0.1, so a PGR3 of 5000 gives 500. When that tax is
    ''' not positive, 51C keeps its value. A captured entry then replaces it with the first nonzero
    ''' Cap, or zero.
    ''' </summary>
    Public Overrides Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim _handler_79 As New CLS_IMPUESTOS()

        Try
            With mCONCEPTOS



                Dim dParteExenta79 As Double = 0
                Dim _dias_periodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim _base As Double = mTRABAJADOR.SueldoDiario * _dias_periodo

                _handler_79.CalculoReglamento113_((_base))

                If (_handler_79.ISPT > 0) Then
                    dParteExenta79 = _handler_79.ISPT / _base
                    Dim _calculo As Double = .Item("PGR3").Total * dParteExenta79
                    .Item("51C").Total = _calculo
                End If
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    ElseIf .Item("51C").Cap2 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap2
                    ElseIf .Item("51C").Cap3 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap3
                    Else
                        .Item("51C").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For the union fee (58), only a captured entry changes the value, to Cap1 or zero; otherwise
    ''' Total keeps what it had.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes the first nonzero of Cap1 to Cap3. With all three zero, or when not
    ''' captured, Total is left unchanged.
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
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund refund (71). A captured entry or any nonzero Cap1 takes Cap1, even
    ''' when captured with Cap1 zero; Cap2 and then Cap3 follow. Otherwise the refund is twice the
    ''' year's 42 accumulation, less what is accumulated under 71, 44 and 44A, plus twice this
    ''' period's 54. The computed refund is also copied to EX44.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    ' Example: 5000 accumulated under 42, nothing under 71, 3000 under 44 and 44A,
                    ' and 250 under 54 give 10000 - 0 - 3000 + 500 = 7500.
                    Dim TOTAL_FA As Double = mACUMULADOS.Item("42").AcumuladoAnual * 2
                    .Item("71").Total = TOTAL_FA - mACUMULADOS.Item("71").AcumuladoAnual
                    .Item("71").Total -= (mACUMULADOS.Item("44").AcumuladoAnual + mACUMULADOS.Item("44A").AcumuladoAnual)
                    .Item("71").Total += (.Item("54").Total * 2)
                    mCONCEPTOS.Item("EX44").Total = .Item("71").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets absence days (DAUS) for the period from gdtFALTAS rows matched by worker key and date
    ''' range. Types F, S and P count as absences, and O and R are counted separately. Each F, S or
    ''' P absence also costs 0.1666 of a day, taken from DVIG and added to DAUS, so DVIG must
    ''' already be set. Example: 3 absences and 1 O or R row give a penalty of 0.4998, so DVIG drops
    ''' by 0.4998 and DAUS is 4.4998.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        'Buscando siempre los dias de ausentismo , para aplicarlos en el finiquito
                        '11Jul2019.-Si el empleado no trabajo ningún día del periodo, no se busca que este computando faltas.
                        Dim strfilter As String
                        Dim _punt As Double
                        Dim _falt As Integer = 0
                        Dim _punt2 As Integer = 0
                        If mTRABAJADOR.DiasTrabajados > 0 Then
                            strfilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
                            _falt = gdtFALTAS.Select(strfilter).Length

                            'Buscando las faltas de asistencia, para calcular su importe en dias para descontarlos del premio de puntualidad, 16 Nov 2007 ****
                            strfilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
                            _punt2 = gdtFALTAS.Select(strfilter).Length

                            If _falt >= 1 Then
                                _punt = (_falt) * 0.1666
                                mCONCEPTOS.Item("DVIG").Total -= _punt

                                mCONCEPTOS.Item("DAUS").Total = (_falt) + (_punt2) + _punt
                            Else
                                mCONCEPTOS.Item("DAUS").Total = (_falt) + (_punt2)
                            End If
                        End If

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exempt parts of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls it after 32, 32A, 32B
    ''' and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the net settlement (FINI) to perceptions less deductions, only for workers paid in
    ''' cash. The pay type is trimmed and compared case-insensitively, and for any other type FINI
    ''' is left untouched.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " + ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Sets the same net figure for workers paid by card or cheque; other pay types leave FINI
    ''' unchanged.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " + ex.Message)


        End Try
    End Function

    ''' <summary>
    ''' Returns the latest anniversary of the hire date that falls strictly before today. It builds
    ''' the hire day and month in the current year and uses the previous year's date if that one is
    ''' today or later. A hire on 29 February maps to 28 February in non-leap years. The date is
    ''' built as a day/month/year string, so Convert.ToDateTime must run under a culture that reads
    ''' the day first.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim dtAniv As Date
        Dim strAniv As String
        Dim imes As Integer = FechaIngreso.Month
        Dim iDia As Integer = FechaIngreso.Day

        If imes = 2 And iDia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                strAniv = (iDia - 1) & "/" & imes & "/" & Date.Now.Year.ToString
            Else
                strAniv = iDia & "/" & imes & "/" & Date.Now.Year.ToString
            End If
        Else
            strAniv = iDia & "/" & imes & "/" & Date.Now.Year.ToString
        End If

        dtAniv = Convert.ToDateTime(strAniv)

        ' DateDiff by days is positive only when the anniversary is before today, so an
        ' anniversary falling today counts as not yet reached.
        If DateDiff(DateInterval.Day, dtAniv, Date.Now) > 0 Then
            fnUltimoAniversario = dtAniv
        Else

            If imes = 2 And iDia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    strAniv = (iDia - 1) & "/" & imes & "/" & Date.Now.Year - 1
                Else
                    strAniv = iDia & "/" & imes & "/" & Date.Now.Year - 1
                End If
            Else
                strAniv = iDia & "/" & imes & "/" & Date.Now.Year - 1
            End If


            fnUltimoAniversario = Convert.ToDateTime(strAniv)
        End If
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. Day counters come first, because later formulas
    ''' read DVIG, DVAC, DPEND and DAUS. Then come perceptions, the perception, exempt and taxable
    ''' totals, the deductions with tax first, and the final totals. The formulas in this class
    ''' catch their own errors and show a message, so a failing step leaves its concepts as they
    ''' were and the run goes on. LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must follow c_DVIG_DIAS_TRABAJADOR_, because it subtracts its absence penalty from
            ' DVIG.
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")            '01-SUELDO DEL TRABAJADOR
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             '03-COMISIONES
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '04-CUARTOS EXTRAS
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '04A-BINIFICACION ANUAL
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '05-DIAS PENDIENTES DE PAGO (DPEND)
            ' Concepts 10, 11, 17, 18, 20A and 70 add into PGR1 here, before the tax steps read
            ' it.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) '10-TIEMPO EXTRAS DOBLE (EXENTO)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '12-ADELANTO DE SUELDO
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '13-GRATIFICACIONES
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            '14-RETROACTIVO DE SUELDO
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '15-BONO DE TURNOS DOBLES
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '16-COMPENSASIONES
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '19-PRIMA DOMINICAL
            ' 20A and 20B read settlement dates and vacation balances from mFINIQUITO.
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)   '20A-VACACIONES PROPORCIONALES
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)   '20B-Liquidacion Saldo Vacaciones
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  '21-PRIMA VACACIONAL PROPORCIONAL
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   '22-PREMIO POR PRODUCTIVIDAD
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   '23-OTRAS PERCEPCIONES
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            '27-AYUDA DE RENTA
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '29-OTRAS PERCEPCIONES
            ' The year-end bonus is priced before d_51B_REGLAMENTO_86_, which reads its Total and
            ' EX30.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)    '30-AGUINALDO PROPORCIONAL
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) '32-GRATIFICACION DE RETIRO
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)    '32A-INDEMNIZACION
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)  '33-PRIMA DE ANTIGUEDAD
            ' Runs only after every indemnity and seniority concept has been priced.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'EXENTOS DE INDEMNIZACION


            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '40-PREMIO DE PUNTUALIDAD
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      '41-PREMIO DE ASISTENCIA
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '42-FONDO DE AHORRO TRABAJADOR
            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '44-DEVOLUCION DE FONDO DE AHORRO TRABAJADOR
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  '44A-DEVOLUCION FONDO AH. EMPRESA
            p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)       '45-VALES DE DESPENSA
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '46-SUBSIDIO POR INCAPACIDAD
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   '50-AJUSTE DE SUELDO NETO
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '70-DIFERENCIA POR TIPO DE CAMBIO


            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               '890-PROYECTADO PERCEPCION DIARIO
            ' PERC is computed here and again near the end, after every deduction step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'PERC-PERCEPCIONES
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'EXEN-EXENTOS
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'PGR1-PERCEPCIONES GRAVADAS 1


            '*** D E D U C C I O N E S
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax steps run in sequence: the concept 51 calculation, then the 86 and 79 rules,
            ' then their adjustments.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)    '51B-ISPT por reglamento 79/86
            d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)    '51C-ajuste de isr para ingresos por salarios, otro regimen, reglamento 79/86
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               '51B-AJUSTE POR EL REGLAMENTO
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)   '51C-ajuste credito al salario 79/86

            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   '52-IMSS
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '53-VALES DE DESPENSA
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)        '54-FONDO DE AHORRO
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)  '54B-devolucion fondo de ahorro
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)   '54C-FONDO DE AHORRO DICIEMBRE
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '55-PENSION ALIMENTICIA
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      '56-CREDITO INFONAVIT
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      '56A-AJUSTE INFONAVIT
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)        '57-APORTACION AL FONACOT
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '58-CUOTA SINDICAL
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)   '58A-CUOTA INCRIPCION UNION
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              '59-COMEDOR/ALIMENTOS
            d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '60-SEGURO DE VIDA GRUPO CROC
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '60A-SEGURO DE VIDA CONFIANZA
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '61-PAGO POR CHEQUE
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)   '62-PRESTAMO DE FONDO DE AHORRO
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)  '63-PRESTAMO DE CAJA DE AHORRO
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)  '64-CAJA DE AHORRO
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     '65-HABITACION
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) '65A-PRESTAMO ESPECIAL O POLIZA NS
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       '65B-GAFETES
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '65C-Ausentismos Finiquito
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '65D-LIBROS DE INGLES
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '65F-TARJETA DE SALUD
            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) '67-AJUSTE DE SUELDO NETO
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   '590-PROYECTADO DEDUCCION DIARIO

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'PVAC
            ' The final totals, PERC, DEDU and the payment amount, follow the last deduction.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'PERC-PERCEPCIONES
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'DEDU-DEDUCCIONES
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'CHEQ
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DOS-Por ciento libre de impuesto sobre nomina

        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO_fin.ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub

End Class
