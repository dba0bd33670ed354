' Computes the amounts of a final employment settlement (finiquito) on top of the payroll rules
' inherited from CLS_DRATEREL_514. Every method reads and writes entries of one shared concept
' collection keyed by code ('10', '20A', 'PGR1', 'EX10' and so on), setting Total and, for many
' perceptions, Exento and Gravado. The taxable part is usually added into PGR1, and the exempt
' part goes into an EX-prefixed entry. ProcesarCalculoFiniquito runs the concepts in a fixed
' order: day counters, then perceptions, totals, deductions, provisions and final totals. Later
' methods therefore read what earlier ones left behind, and a captured value (Capturado,
' Cap1..Cap3) usually replaces the computed path.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.OBJECTS
Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement versions of concept rules are called side by side with inherited calculators such as
''' p_01_Sueldo, fnAplicaPercepciones and the provision methods, and all of them receive the same
''' CLS_COLLECTION_CONCEPTOS instance, so a value one method leaves in a concept becomes the input
''' of the next call.
''' </summary>
Public Class CLS_DRATEREL_514_fin
    Inherits CLS_DRATEREL_514
    Private OPERACION As String


#Region " Conceptos  "
#Region " 10 Horas Extras "
    '10 = Horas extras
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes overtime concepts 10, 11, 17 and 18 and splits them into exempt and taxable
        ' parts. Concepts 10, 17 and 18 share one daily exemption ceiling, so what EX10 and EX17
        ' already used is taken off what 17 and 18 may still exempt, which makes the order 10, 17,
        ' 18 inside this method essential. Taxable parts are added to PGR1 with +=, so PGR1 is
        ' expected to hold earlier perceptions and is not reset here.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only 10, 11 and EX10 are zeroed at the start; 17, 18, EX17 and EX18 keep
                    ' whatever they held until their own captured branch assigns them.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0

                    ' The multiplier doubles the ceiling when concept 10 has 9 or more units in
                    ' Cap1: Cap1 = 6 gives 1, Cap1 = 10 gives 2. It is taken once from concept 10
                    ' and reused for 17 and 18.
                    Dim VecesSueldo As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                    If .Item("10").Capturado Then

                        ' Cap1 is hours and Cap2 an amount, and exactly one of them must be
                        ' nonzero. With Cap1 the pay is the hourly rate (daily wage / 8) doubled:
                        ' a wage of 400 gives 50 an hour, 100 per overtime hour, and 5 hours give
                        ' 500. If both are nonzero, or both zero, neither branch runs and Total
                        ' stays 0.
                        If (.Item("10").Cap1 <> 0) And .Item("10").Cap2 = 0 Then
                            .Item("10").Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                        End If


                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' Ceiling = daily base × 5 × multiplier, where the base is UMA_Diario when
                        ' the concept is flagged Exento_UMA and SalarioMinimoDf otherwise; a base
                        ' of 100 with multiplier 1 gives 500.
                        Dim TopeExentoDiario As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesSueldo
                        ' The wage test always compares with SalarioMinimoDf, whatever Exento_UMA
                        ' says; at or below it the whole amount is exempt and nothing is added to
                        ' PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            'Si el trabajador percibe el salario mínimo o menos, el pago es exento
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Half the payment is exempt while that half fits under the ceiling.
                            ' With a ceiling of 500, a Total of 500 gives half 250, so EX10 = 250
                            ' and PGR1 grows by 250; a Total of 1400 gives half 700 > 500, so the
                            ' else branch exempts 500 and adds the other 900 to PGR1.
                            If (.Item("10").Total / 2) <= TopeExentoDiario Then 'El 50% del pago de horas-extra es exento
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += (.Item("10").Total / 2)
                                .Item("10").Exento = .Item("10").Total / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            Else 'El exento no puede exeder el limite de la UMA
                                .Item("EX10").Total = TopeExentoDiario
                                .Item("PGR1").Total += (.Item("10").Total - TopeExentoDiario)
                                .Item("10").Exento = TopeExentoDiario
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            End If
                        End If


                    End If


                    ' 11 Horas Extras Dobles
                    If .Item("11").Capturado Then

                        ' Concept 11 pays three times the hourly rate per unit in Cap1 (a wage of
                        ' 400 gives 150 per hour) and has no exemption, so the whole amount goes
                        ' to PGR1.
                        .Item("11").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                    End If


                    '17 Horas Extras Triples 
                    If .Item("17").Capturado Then

                        If (.Item("17").Cap1 <> 0) And .Item("17").Cap2 = 0 Then
                            ' For 17, Cap1 is multiplied by twice the full daily wage, not the
                            ' hourly rate: Cap1 = 2 with a wage of 400 gives 1600.
                            .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                        End If

                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        ' Each concept rebuilds the ceiling from its own Exento_UMA flag but
                        ' reuses the multiplier taken from concept 10.
                        Dim TopeExentoDiario As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesSueldo
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            'Si el trabajador percibe el salario mínimo o menos, el pago es exento
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The half of 17 is tested together with what EX10 already used.
                            ' Ceiling 500, EX10 300 and a 17 total of 600: 300 + 300 = 600 > 500,
                            ' so the else branch gives EX17 = 200 and adds 400 to PGR1.
                            If ((.Item("17").Total / 2) + .Item("EX10").Total) <= TopeExentoDiario Then 'El 50% del pago de horas-extra es exento
                                .Item("EX17").Total = .Item("17").Total / 2
                                .Item("PGR1").Total += (.Item("17").Total / 2)
                                .Item("17").Exento = .Item("17").Total / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            Else 'El exento no puede exeder el limite de la UMA
                                ' Only what is left of the ceiling after EX10 is exempt, and
                                ' Gravado is Total minus that remainder, so Exento plus Gravado
                                ' equals Total in every branch.
                                .Item("EX17").Total = TopeExentoDiario - .Item("EX10").Total
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = TopeExentoDiario - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            End If
                        End If
                    End If

                    '18 Horas Extras Doble descanso 
                    If .Item("18").Capturado Then

                        If (.Item("18").Cap1 <> 0) And .Item("18").Cap2 = 0 Then
                            ' Same rule as 17: Cap1 days at twice the daily wage, or Cap2 as a
                            ' direct amount.
                            .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                        End If


                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        Dim TopeExentoDiario As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesSueldo
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            'Si el trabajador percibe el salario mínimo o menos, el pago es exento
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Concept 18 gets the ceiling that remains after both EX10 and EX17.
                            ' Ceiling 500, EX10 250, EX17 200 and an 18 total of 300: 150 + 450 =
                            ' 600 > 500, so EX18 = 50 and PGR1 grows by 250.
                            If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= TopeExentoDiario Then 'El 50% del pago de horas-extra es exento
                                .Item("EX18").Total = .Item("18").Total / 2
                                .Item("PGR1").Total += (.Item("18").Total / 2)
                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            Else 'El exento no puede exeder el limite de la UMA
                                .Item("EX18").Total = TopeExentoDiario - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = TopeExentoDiario - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            End If
                        End If
                    End If


                End With
            End With
        Catch ex As Exception
            ' An exception shows a message and returns; concepts already assigned before the
            ' failure keep their new values.
            Windows.Forms.MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 19 Prima Dominical "
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the Sunday premium 19 with an exemption of one base day per Sunday worked; the
        ' excess over that goes to PGR1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when any of Cap1, Cap2 or Capturado is set. Cap2 is tested first and,
                    ' when nonzero, the method exits after it, so the exclusion rules below apply
                    ' only to the Cap1 path.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        Dim UmaDiaria As Double

                        If .Item("19").Cap2 <> 0 Then
                            ' Cap2 counts Sundays: Total = Sundays × daily wage × PrimaDominical.
                            ' With 2 Sundays, a wage of 400 and a PrimaDominical of 0.25 the total
                            ' is 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UmaDiaria = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt limit is one base day per Sunday. Base 100 and 2 Sundays
                            ' give 200; a total of 200 is not greater, so all of it is exempt,
                            ' while a total of 300 would exempt 200 and add 100 to PGR1.
                            If .Item("19").Total > (UmaDiaria * .Item("19").Cap2) Then
                                .Item("EX19").Total = UmaDiaria * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - (UmaDiaria * .Item("19").Cap2))
                                .Item("19").Exento = UmaDiaria * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                            Exit Function
                        End If

                        If .Item("19").Cap1 <> 0 Then
                            ' Select Case True takes the first case that holds. Each exclusion
                            ' parameter is searched with InStr for the worker's trimmed code, so a
                            ' match anywhere inside the parameter text counts. A match, or a
                            ' Sunday rest day, clears Capturado and exits without touching Total.
                            Select Case True
                                Case InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0
                                    .Item("19").Capturado = False
                                    Exit Function
                                Case InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0
                                    .Item("19").Capturado = False
                                    Exit Function
                                Case InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0
                                    .Item("19").Capturado = False
                                    Exit Function
                                Case mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO"
                                    .Item("19").Capturado = False
                                    Exit Function
                            End Select

                            ' Same calculation and exemption as the Cap2 path, with Cap1 as the
                            ' count of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UmaDiaria = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (UmaDiaria * .Item("19").Cap1) Then
                                .Item("EX19").Total = UmaDiaria * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - (UmaDiaria * .Item("19").Cap1))
                                .Item("19").Exento = UmaDiaria * .Item("19").Cap1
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
            Windows.Forms.MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " 20A Vacaciones "
    '20A = Vacaciones proporcionales al tiempo laborado 
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Computes proportional vacation 20A in one of three ways: captured days or amount, a
        ' share accrued since the last anniversary, or for settlement key F09 a day count looked
        ' up by completed years. It then copies the days into DVAC and, if concept 21 has no input
        ' of its own, into 21 Cap1 so the vacation premium works from the same days.
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado Then
                        ' Captured: Cap1 is days at the daily wage, otherwise Cap2 is the amount;
                        ' the whole total is taxable and goes to PGR1.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0 ' Este concepto es 100% gravado
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' Clearing 21 here lets the block at the end of the method refill 21 Cap1
                        ' from the days computed below.
                        If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            Dim DiasVacaGanadosAntPeriodoAnterior = 0
                            Dim ultimoAniversario As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            ' fnUltimoAniversario gives an anniversary date from the hire date;
                            ' when the leave date is earlier, one year is taken off so the span
                            ' starts on or before the leave date.
                            If mFINIQUITO.FechaBaja < ultimoAniversario Then
                                ultimoAniversario = DateAdd(DateInterval.Year, -1, ultimoAniversario)
                            End If

                            ' DateDiff plus one counts both end days: an anniversary on 1 March
                            ' and leave on 31 March give 31 days.
                            Dim NumeroDias As Integer = DateDiff(DateInterval.Day, ultimoAniversario, mFINIQUITO.FechaBaja) + 1
                            ' Vacation accrues at the yearly entitlement over 365 per day: 12 days
                            ' a year over 31 days gives 12 / 365 × 31 ≈ 1.019 days, which at a
                            ' wage of 400 is about 407.67.
                            Dim DiasVacaGanadosDia As Double = (mTRABAJADOR.PrestacionVacaciones / 365)
                            Dim DiasVacaGanados As Double = DiasVacaGanadosAntPeriodoAnterior
                            DiasVacaGanados += DiasVacaGanadosDia * NumeroDias
                            Dim MontoDiasVacGanados As Double = (DiasVacaGanados * mTRABAJADOR.SueldoDiario)
                            Dim MontoPrimaVacacional As Double = (.Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100))

                            ' Cap1 keeps the fractional day count, which is what later feeds DVAC
                            ' and concept 21.
                            .Item("20A").Cap1 = DiasVacaGanados 'Número d Días Proporcionales a la Antigüedad
                            .Item("20A").Total = MontoDiasVacGanados 'Monto d Vacaciones proporcionales

                            .Item("PGR1").Total += MontoDiasVacGanados ' Los días de vacaciones también impactan en la percepción grabada
                            .Item("20A").Exento = 0 ' Este concepto es grabado
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            ' For F09, full years are days \ 365, so 547 and 548 days are
                            ' both 1 year. Zero becomes 1, so the factor lookup always gets
                            ' at least one year.
                            Dim mAniosComplet As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mAniosComplet = mAniosComplet \ 365
                            mAniosComplet = Convert.ToInt32(Decimal.Truncate(mAniosComplet))
                            mAniosComplet = IIf(mAniosComplet <= 0, 1, mAniosComplet)
                            Dim DiasVacaGanados As Double = 0
                            ' Only the first row is read, and a table with no rows counts as 0
                            ' days. A null VACACIONES_DIF counts as 0 days.
                            Dim DATFINIQDIF As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosComplet)
                            If Not DATFINIQDIF Is Nothing AndAlso DATFINIQDIF.Rows.Count > 0 Then
                                Dim DATFILA As DataRow = DATFINIQDIF.Rows(0)
                                ' The looked-up value is stored in a Double, so a fractional day
                                ' count from the table stays fractional.
                                DiasVacaGanados = IIf(Not IsDBNull(DATFILA("VACACIONES_DIF")), DATFILA("VACACIONES_DIF"), 0)
                            End If

                            ' This branch sets the amount and its split but, unlike the other two
                            ' branches, adds nothing to PGR1.
                            mCONCEPTOS.Item("20A").Cap1 = DiasVacaGanados 'Número d Días Proporcionales a la Antigüedad
                            mCONCEPTOS.Item("20A").Total = DiasVacaGanados * mTRABAJADOR.SueldoDiario 'Monto d Vacaciones proporcionales

                            mCONCEPTOS.Item("20A").Exento = 0 ' Este concepto es grabado
                            mCONCEPTOS.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If

                    End If
                    'Dvac Dias de vacaciones
                    mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1
                    ' Concept 21 is filled from 20A only when it has no Cap3, is not captured and
                    ' its Cap1 is still zero; it is then marked captured, so
                    ' p_21_PRIMA_VACACIONAL_FIN_ takes its captured path with these days. A 21
                    ' entered by the user keeps its own values.
                    If (mCONCEPTOS.Item("21").Cap3 = 0) And mCONCEPTOS.Item("21").Capturado = False Then
                        If (mCONCEPTOS.Item("21").Cap1 = 0) And mCONCEPTOS.Item("21").Capturado = False Then
                            mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If
                Catch ex As Exception
                    Windows.Forms.MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
#End Region

#Region " 20B SALDO DE VACACIONES "
    '20B SALDO DE VACACIONES
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Settles the remaining vacation balance 20B as days at the daily wage, taking the balance
        ' from the capture or, when PagaVac is "SI", from the first row of gdtVACACIONESSALDOS for
        ' this worker.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mFINIQUITO
                        Dim DATFOUND() As DataRow
                        Dim SALDO As Integer = 0
                        Dim PRESTACION As Integer = 0
                        Dim DURACION As Integer = 0
                        ' When captured only Cap1 is used; PRESTACION and DURACION stay 0, so the
                        ' write-back below clears Cap2 and Cap3.
                        If mCONCEPTOS.Item("20B").Capturado Then
                            SALDO = mCONCEPTOS.Item("20B").Cap1
                        Else
                            '2E - VACACIONES
                            If mFINIQUITO.PagaVac = "SI" Then
                                ' Single quotes in the key are doubled so the DataTable filter
                                ' stays a valid string literal.
                                DATFOUND = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                                If DATFOUND.Length > 0 Then
                                    ' SALDO, PRESTACION and DURACION are Integer, so the row
                                    ' values are converted to whole numbers on assignment.
                                    SALDO = DATFOUND(0).Item("SALDO")
                                    PRESTACION = DATFOUND(0).Item("PRESTACION")
                                    DURACION = DATFOUND(0).Item("DURACION")
                                    mCONCEPTOS.Item("20B").Cap1 = SALDO
                                    mCONCEPTOS.Item("20B").Cap2 = PRESTACION
                                    mCONCEPTOS.Item("20B").Cap3 = DURACION
                                End If
                            End If
                        End If
                        ' Cap1..Cap3 are always rewritten, so with no capture, PagaVac other than
                        ' "SI" or no matching row all three become 0 and Total becomes 0.
                        mCONCEPTOS.Item("20B").Cap1 = SALDO
                        mCONCEPTOS.Item("20B").Cap2 = PRESTACION
                        mCONCEPTOS.Item("20B").Cap3 = DURACION
                        ' 5 days at a wage of 400 give 2000, all taxable; this method records the
                        ' split but does not add to PGR1.
                        mCONCEPTOS.Item("20B").Total = SALDO * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20B").Exento = 0
                        mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 21 PRIMA VACACIONAL "
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Either the captured or the proportional calculation runs, never both. Capturado
                ' may have been set by p_20A_VacacionesProporcion, which is why the driver calls
                ' 20A before this.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
#End Region

#Region " 30 AGUINALDO PROPORCIONAL "
    '30.0 Aguinaldo Anual Proporcional 
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        ' Declared outside the Try so both branches share them; DiasAguinaldo is Integer, so any
        ' day count stored in it is whole.
        Dim DiasPorAguinaldo As Double
        Dim DiasAguinaldo As Integer
        Dim Aguinaldo As Double

        With mTRABAJADOR
            With mCONCEPTOS

                Try
                    ' Captured values are amounts, not days: the first nonzero of Cap1 or Cap2
                    ' becomes Total, and Cap1 is not multiplied by the wage here.
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else

                        Dim fechaAniversario As DateTime
                        If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then

                            ' The year comes from the leave date. "01/01/" reads the same
                            ' whether the culture puts the day or the month first.
                            fechaAniversario = "01/01/" + mFINIQUITO.FechaBaja.Year.ToString()
                            ' A worker hired during the leave year accrues from the hire date
                            ' instead of 1 January.
                            If mFINIQUITO.FechaIngreso >= fechaAniversario Then
                                fechaAniversario = mFINIQUITO.FechaIngreso
                            End If

                            'Calcular días pagados

                            Dim auxFaltasDañoMaterial As Integer = 0

                            ' Each absence row of type F, P, X or S dated within the accrual span
                            ' removes one day. Dates are written as MM/dd/yyyy between # signs,
                            ' the form DataTable filter expressions expect whatever the culture.
                            Dim DATOS_P As DataTable = mTRABAJADOR.GetAusentismos()
                            If (DATOS_P IsNot Nothing) Then
                                Dim query As String = "(fecha_ausentismo>=#" & Format(fechaAniversario, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                                Dim existing() As DataRow = DATOS_P.Select(query)
                                auxFaltasDañoMaterial = existing.Length
                            End If

                            ' Worked example: 1 January to 31 March is 90 days; 2 absences leave
                            ' 88; an entitlement of 15 days gives 15 / 365 × 88 ≈ 3.616 days, and
                            ' at a wage of 400 about 1446.58.
                            Dim Diasdedevengue As Integer = DateDiff(DateInterval.Day, fechaAniversario, mFINIQUITO.FechaBaja) + 1
                            DiasAguinaldo = Diasdedevengue - auxFaltasDañoMaterial
                            DiasPorAguinaldo = (mTRABAJADOR.PrestacionAguinaldo / 365)
                            Aguinaldo = DiasPorAguinaldo * DiasAguinaldo * mTRABAJADOR.SueldoDiario    ' Monto  del Aguinaldo Proporcional       
                            ' Cap1 stores the fractional days, while DiasAguinaldo holds the
                            ' whole-day count used in the product above.
                            .Item("30").Cap1 = DiasPorAguinaldo * DiasAguinaldo ' Numero de dias de Aguinaldo
                            .Item("30").Total = Aguinaldo

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                            ' Completed years are found as for 20A: inclusive days divided by 365
                            ' with integer division, at least 1. 800 days give 2.
                            Dim mAniosComplet As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mAniosComplet = mAniosComplet \ 365
                            mAniosComplet = Convert.ToInt32(Decimal.Truncate(mAniosComplet))
                            mAniosComplet = IIf(mAniosComplet <= 0, 1, mAniosComplet)
                            DiasAguinaldo = 0
                            Dim DATFINIQDIF As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosComplet)
                            If Not DATFINIQDIF Is Nothing AndAlso DATFINIQDIF.Rows.Count > 0 Then
                                Dim DATFILA As DataRow = DATFINIQDIF.Rows(0)
                                ' AGUINALDO_DIF is stored in the Integer DiasAguinaldo, so a
                                ' fractional table value is rounded to whole days; a null counts
                                ' as 0.
                                DiasAguinaldo = IIf(Not IsDBNull(DATFILA("AGUINALDO_DIF")), DATFILA("AGUINALDO_DIF"), 0)
                            End If

                            .Item("30").Cap1 = DiasAguinaldo ' Numero de dias de Aguinaldo
                            .Item("30").Total = DiasAguinaldo * mTRABAJADOR.SueldoDiario 'Monto  del Aguinaldo Proporcional 

                        End If

                    End If
                    ' The annual exemption is 30 base days minus what EX30 already exempted this
                    ' year, never below 0. Base 100 gives 3000; with 1000 already exempt the
                    ' remainder is 2000, and a total of 2500 splits into 2000 exempt and 500
                    ' taxable.
                    Dim ExcentoUMA_G_Monto As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    ExcentoUMA_G_Monto -= mANUALES("EX30").AcumuladoAnual
                    ExcentoUMA_G_Monto = IIf(ExcentoUMA_G_Monto < 0, 0, ExcentoUMA_G_Monto)
                    ' When the remainder covers the total, the whole aguinaldo is exempt. PGR1 is
                    ' not changed anywhere in this method.
                    If (.Item("30").Total > (ExcentoUMA_G_Monto)) And ExcentoUMA_G_Monto > 0 Then
                        .Item("EX30").Total = ExcentoUMA_G_Monto
                        .Item("30").Exento = ExcentoUMA_G_Monto
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf (.Item("30").Total <= ExcentoUMA_G_Monto) And ExcentoUMA_G_Monto > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf ExcentoUMA_G_Monto = 0 Then
                        .Item("EX30").Total = 0.01
                        .Item("30").Exento = 0.01
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                Catch ex As Exception
                    Windows.Forms.MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
#End Region

#Region " 32 Indemnizacion "

    ''' <summary>
    ''' Sets severance concept 32 from a capture or from the settlement record. Key F05 always takes
    ''' its own branch, even when 32 is captured, and uses Cap3 as the daily rate instead of the
    ''' worker's wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Calcular aquí en base el motivo de baja y afectar al concepto 32.0
        Try
            With mCONCEPTOS("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Captured: Cap1 is days at the daily wage, otherwise Cap2 or Cap3 is an
                    ' amount; the first nonzero one wins.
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

                    ' The settlement fields are tried in order: amount, then months at 30 days
                    ' each, then severance days, then seniority days. 3 months at a wage of 400
                    ' give Cap1 90 and Total 36000. If all are zero, Cap1 and Total keep their
                    ' previous values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then

                    ' For F05, Cap3 must already hold the daily rate: Cap1 becomes the amount
                    ' divided by it, and day counts are multiplied by it.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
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
            Windows.Forms.MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
#End Region

#Region "32A Indemnización 20 días por año "
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim TopeDiario As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasDeIndemnizacion As Double

            ' Captured: Cap1 is taken as the year figure and Cap2 as the amount.
            If mCONCEPTOS("32A").Capturado Then
                DiasDeIndemnizacion = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ' Years = seniority days / 365; a fractional part of 0.49 or more rounds up,
                ' anything less keeps the exact fraction. 1000 days give 2.74, so 3; 900 days give
                ' about 2.47 and stay unrounded.
                DiasDeIndemnizacion = mFINIQUITO.AntiguedadDias
                DiasDeIndemnizacion = DiasDeIndemnizacion / 365
                If (DiasDeIndemnizacion - Decimal.Truncate(DiasDeIndemnizacion) >= 0.49) Then
                    DiasDeIndemnizacion = Decimal.Truncate(DiasDeIndemnizacion) + 1
                Else
                    DiasDeIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' The amount is recalculated only for key F03 or a worker seniority of 15 or more;
            ' otherwise Total keeps the captured or previous value. Cap1 becomes the year figure
            ' times the worker's seniority expressed in days, and Total is that times the daily
            ' wage; when both conditions hold, the second block writes the same values again.
            If DiasDeIndemnizacion > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = DiasDeIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = DiasDeIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            ' No exemption is applied to 32A inside this method, and PGR1 is not changed.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 32B "
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the amount; otherwise Total is left as it was, and no
                ' exempt or taxable split is recorded.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 33 PRIMA ANTIGUEDAD "
    '33.0 Prima de Antiguedad 
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try

            'Concepto por aplicarse solo a los TERCEROS CONTADOS CON ANTIGUEDAD MAYOR A QUINCE AÑOS
            'y cuando el trabajador se acoja a la renuncia voluntaria establecida en los artículos 161 y 162 de la Ley Federal del Trabajo
            Dim TopeDiario As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The daily rate for seniority premium 33 is the worker's wage but never more than
            ' twice the base (UMA_Diario when AplicaUma is "SI", otherwise SalarioMinimoDf).
            With mCONCEPTOS("33")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days use the capped rate: with base 100 a wage of 400 exceeds
                        ' 200, so 12 days give 2400. Cap2 is a direct amount.
                        If mTRABAJADOR.SueldoDiario > ((TopeDiario) * 2) Then
                            .Total = .Cap1 * ((TopeDiario) * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    Dim Antiguedad As Double
                    ' Settlement seniority in years is rounded with 0.49 as the threshold: 7.5
                    ' becomes 8, 7.4 becomes 7.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        If (Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49) Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If
                        ' Total = rate × PrimaAntiguedad × years, with Cap1 holding
                        ' PrimaAntiguedad. A rate of 200, PrimaAntiguedad 12 and 8 years give
                        ' 19200.
                        If mTRABAJADOR.SueldoDiario > ((TopeDiario) * 2) Then
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = ((TopeDiario) * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        Else
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        End If
                    End If


                    ' The 15-year test uses the worker's Antiguedad, but the years multiplied come
                    ' from the settlement's Antiguedad. If the key is not F03 and the worker has
                    ' under 15 years, Total is not changed. No exempt split or PGR1 change happens
                    ' here.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        If (Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49) Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If
                        If mTRABAJADOR.SueldoDiario > ((TopeDiario) * 2) Then
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = ((TopeDiario) * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        Else
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 40B Premio Puntualidad "
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' PGR1 is incremented on every call, captured or not, with whatever Total holds.
                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after this in the driver and may overwrite
                ' 40B, and that later value is not added here.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0 ' Este concepto es 100% gravado
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 41A Premio Asistencia "
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' Cap2 as an amount wins over Cap1; the result is mirrored into 53E.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                ' Added to PGR1 on every call, captured or not, as a fully taxable amount.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0 ' Este concepto es 100% gravado
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 41C PREMIO ASISTENCIA CC "
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        ' Cap1 is days at the daily wage. The same total is copied into 40B with
                        ' its own fully taxable split.
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total  ' Para que se integre al área de crédito
                        .Item("40B").Exento = 0 ' Este concepto es 100% gravado
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' PGR1 receives the 41C total; the copy placed in 40B is not added a second
                    ' time here.
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0 ' Este concepto es 100% gravado
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 44 DEVOLUCIÓN DE APORTACIÓN A FONACOT  "
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("44")
                    ' Captured: the first nonzero of Cap1..Cap3 becomes Total, all of it exempt.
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
                        mCONCEPTOS("EX44").Total = .Exento
                    Else
                        ' Without capture, Total and Exento start from balance "54" when it
                        ' exists, and concept 42 of this run is added on top; if the balance is
                        ' missing, the previous Total and Exento receive the addition. A balance
                        ' of 3000 and 42 = 200 give 3200.
                        If mSALDOS("54") IsNot Nothing Then
                            .Total = mSALDOS("54").Saldo
                            .Exento = mSALDOS("54").Saldo
                        End If
                        .Total += mCONCEPTOS("42").Total
                        .Exento += mCONCEPTOS("42").Total
                        ' EX44 is assigned here and p_44A adds to it, so 44 must run before 44A or
                        ' 44A's share would be overwritten.
                        mCONCEPTOS("EX44").Total = .Exento
                    End If
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 44A DEVOLUCIÓN APORTA FONACOT EMPRESA "
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("44A")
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
                        ' += accumulates onto the EX44 set by p_44; the employer share also adds
                        ' concept 42, so with balances of 3000 and 3000 and 42 = 200, EX44 ends at
                        ' 6400.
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
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 45. VALES "
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DiasVigentes As Integer

                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        ' Day count: DVIG only when DNOM is zero, otherwise DNOM; with both zero
                        ' it stays 0. SEPD and DPEND are then added.
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            DiasVigentes = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            DiasVigentes = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            DiasVigentes = .Item("DNOM").Total
                        End If

                        DiasVigentes = DiasVigentes + .Item("SEPD").Total + .Item("DPEND").Total
                        ' The monthly limit of 30 base days is prorated to the days counted, which
                        ' comes to base × days: base 100 and 15 days give 1500.
                        Dim ExentoUMA_G_Monto As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                        ExentoUMA_G_Monto = ExentoUMA_G_Monto / 30 * DiasVigentes

                        Dim ValeDespensa As Double = 0

                        .Item("45").Total = ValeDespensa
                        ' A captured Cap1 is the voucher amount and is fully exempt, with no limit
                        ' applied.
                        If .Item("45").Capturado Then
                            ValeDespensa = .Item("45").Cap1 ' Monto capturado en el Kardex
                            .Item("45").Total = ValeDespensa
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ValeDespensa
                            .Item("49").Exento = ValeDespensa
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim Factor As Double
                            ' Workers whose type starts with "S" use ValesDespensaSp, all others
                            ' ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Factor = gPARAMS02.ValesDespensaSp
                            Else
                                Factor = gPARAMS02.ValesDespensaCp
                            End If
                            ' A wage of 400, 15 days and a factor of 0.1 give 600, under the 1500
                            ' limit, so all 600 is exempt. The split is recorded on 49 and EX49,
                            ' not on 45, and PGR1 is not changed.
                            ValeDespensa = mTRABAJADOR.SueldoDiario * DiasVigentes * Factor
                            .Item("45").Total = ValeDespensa
                            Dim ExentoRemanente As Double = IIf(.Item("45").Total <= ExentoUMA_G_Monto, .Item("45").Total, ExentoUMA_G_Monto)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ExentoRemanente
                            .Item("49").Exento = ExentoRemanente
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
#End Region

#Region " 45A Complemento Despensa Final  "
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            ' Total is reset first, so only a capture produces a nonzero 45A.
                            mCONCEPTOS.Item("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()
                            Dim DiasDelMes As Double = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                            ' Days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO from this run, so
                            ' DVAC from p_20A must already be set: 12 + 1 + 2 + 0 − 1 + 0 give 14.
                            Dim DiasVigentes = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total)
                            DiasVigentes = DiasVigentes - mCONCEPTOS("DAUS").Total
                            DiasVigentes = DiasVigentes + mCONCEPTOS("DIASO").Total
                            Dim DiasVigentesAcumulado = (mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual)
                            DiasVigentesAcumulado = DiasVigentesAcumulado - mANUALES("DAUS").AcumuladoMensual
                            DiasVigentesAcumulado = DiasVigentesAcumulado + mANUALES("DIASO").AcumuladoMensual

                            ' The cap is 30 base days rounded to a whole amount: base 113.14 gives
                            ' 3394.2, so 3394.
                            Dim UmaDiaria As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            UmaDiaria = Math.Round(UmaDiaria, 0)

                            If mCONCEPTOS.Item("45A").Capturado Then
                                If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                                Else
                                    ' Cap2 is taken as the amount with no cap. Otherwise Cap1 is a
                                    ' monthly amount prorated by days and capped: 1200 for 15 days
                                    ' gives 600.
                                    mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DiasVigentes
                                    If mCONCEPTOS.Item("45A").Total > UmaDiaria Then
                                        mCONCEPTOS.Item("45A").Total = UmaDiaria
                                    End If
                                End If
                            End If
                            ' Fully taxable and added to PGR1 on every call.
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                            mCONCEPTOS.Item("45A").Exento = 0 ' Este concepto es 100% gravado
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function
#End Region

#Region " 49Y LIQ. CAJA AHORRO "
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("49Y")
                    ' Captured: first nonzero of Cap1..Cap3. Otherwise balance "64" when present;
                    ' if it is absent Total is unchanged. No exempt split is recorded.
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
                        If mSALDOS("64") IsNot Nothing Then
                            .Total = mSALDOS("64").Saldo
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 49Z Interes FAR "
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                With .Item("49Z")
                    ' Only a capture sets the amount; otherwise Total keeps its earlier value.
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
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "CONCEPTOS DE DEDUCCIONES"

#Region " 51 ISPT "
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            ' The tax is computed entirely by CalculaISRFiniquitoIncisoC; the driver calls this
            ' only after the PERC, EXEN and PGR1 totals. Being Overridable, a derived class can
            ' replace it while the driver stays the same.
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

#End Region

#Region " 53 Vales De Despensa "
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' A captured Cap1 wins; otherwise the deduction mirrors 45, and a negative 45
                ' gives 0. p_45_ValesDespensa_FIN must have run first.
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
            Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 54B DEVOLUCION AHORRO"
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' What was already returned this year is subtracted from the computed refund.
            Dim TotAcumDev As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS("54B")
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
                        If mSALDOS("54") IsNot Nothing Then
                            ' Refund = balance 54 + balance 54A (0 when missing) + twice concept
                            ' 42 − accumulated returns: 3000 + 3000 + 400 − 1000 give 5400.
                            ' Nothing is computed when balance 54 is missing.
                            .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - TotAcumDev
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 58 CUOTA SINDICAL "
    '58.0 Cuota Sindical Ordinaria   
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        Dim TopeCuotaSindicalOrdinaria As Double
                        TopeCuotaSindicalOrdinaria = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Reset first, so 58 is 0 unless captured or one of the rules below
                        ' applies; the non-captured rules also need a nonzero DVIG.
                        mCONCEPTOS.Item("58").Total = 0
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then
                            ' The fixed CuotaSindicalMonto applies to category "S" workers with a
                            ' nonzero amount outside the listed companies, or, because of the Or,
                            ' to company 005 outside branch 005 whatever the category.
                            If ((mTRABAJADOR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And _
                            (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And _
                             mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009")) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    ' Company 003: 3% of the daily wage per payroll day; a wage of
                                    ' 400 and 6 days give 72.
                                    mCONCEPTOS.Item("58").Total = ((mTRABAJADOR.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                    ' Company 009 with payroll days: twice the fixed amount minus
                                    ' the 58A already accumulated this month.
                                    mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - .Item("58A").AcumuladoMensual 'Separar para el CROC
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 58A SEGURO DE VIDA CROC "
    'Cuota separada de las cuotas generadas en el sistema de prenómina
    'Valor mensual del seguro, descontando lo acumulado en el mes
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        ' Applies to companies 009 or 012, category "S", with at least one payroll
                        ' day.
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then 'Cuando va Nómina el trabajdor pagara su cuota CROC
                            'Descontar CROC de los Sindicalizados 
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            Else
                                ' Tops the month up to 69: with 40 already deducted this month it
                                ' deducts 29; at 69 or more nothing is set and Total keeps its
                                ' previous value.
                                If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If

                        End If

                    End With


                End With


            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 58B D_59_CUOTA_SINDICAL_OTROS_DESCUENTOS"
    'Cuota sindical funeraria, separada de las cuotas generadas en el sistema de prenómina
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then 'Cuando va Nómina el trabajdor pagara su cuota FUNERARIA
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            Else
                                ' Same top-up rule with a monthly amount of 5: 3 already deducted
                                ' gives 2.
                                If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                End If
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 66 SEGURO VIVIENDA "
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    'Cuota fija del seguro Infonavit
                    If mCONCEPTOS.Item("56").Total <> 0 Then
                        ' Rules only run when concept 56 has a nonzero total in this run;
                        ' otherwise 66 is 0. The driver also calls this only when DVIG is
                        ' positive.
                        If mCONCEPTOS.Item("66").Capturado Then
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If
                        Else
                            ' Without capture, the premium tops the two-month period up to
                            ' PolizaSeguroInfonavit: a parameter of 15 with 10 accumulated gives
                            ' 5, and an accumulation at or above the parameter gives 0.
                            If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End If
                    Else
                        mCONCEPTOS.Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region " 99 SobreGiro "
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets it; otherwise the earlier Total remains.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "Conceptos de captura conceptual "
#Region " DINCAP Dias Incapcidad "
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaI, FechaF As Date
                        Dim DATOS_P As DataTable
                        Dim Valor As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' TipoCorteIncapacidades "A" counts over the cut-off dates, any other
                            ' value over the period dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaI = mPERIODO.FechaCorteInicial
                                FechaF = mPERIODO.FechaCorteFinal
                            Else
                                FechaI = mPERIODO.FechaInicial
                                FechaF = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement falls inside the window, counting
                            ' starts from it.
                            If (mTRABAJADOR.FechaUltimoMov >= FechaI) And (mTRABAJADOR.FechaUltimoMov <= FechaF) Then
                                FechaI = mTRABAJADOR.FechaUltimoMov
                            End If


                            DATOS_P = mTRABAJADOR.GetAusentismos()
                            If (DATOS_P IsNot Nothing) Then
                                Dim query As String = "(fecha_ausentismo>=#" & Format(FechaI, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(FechaF, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('I'))"
                                Dim existing() As DataRow = DATOS_P.Select(query)
                                Valor = existing.Length
                            End If
                            mCONCEPTOS.Item("DINCAP").Total = Valor
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region " DIASF Dias_Faltas Injustificadas "
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When not captured, DIASF is set only if PagoVigencia is "NO"; otherwise it is left
        ' unchanged.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Valor As Integer = 0 ' se inicializa la variable Valor en 0
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then 'Si la variable DIAS F, esta capturada en Kardex, 
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1 ' Entonces el Total de la varable es lo que se capturo en cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then ' Sino existe captura y el pago por Vigencia es NO , Faltas se calcula asi
                            Dim FechaI, FechaF As Date
                            Dim SqlWhere As String

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaI = mPERIODO.FechaCorteInicial
                                FechaF = mPERIODO.FechaCorteFinal
                            Else
                                FechaI = mPERIODO.FechaInicial
                                FechaF = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= FechaI) And (mTRABAJADOR.FechaUltimoMov <= FechaF) Then
                                FechaI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Quotes in the worker key are doubled so the filter stays valid.
                            ' Every row of gdtFALTAS for this worker counts as one absence.
                            SqlWhere = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"

                            Valor = gdtFALTAS.Select(SqlWhere).Length

                            ' Payroll type "1" is limited to 6: a count of 8 becomes 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Valor > 6 Then
                                Valor = 6
                            End If

                            mCONCEPTOS.Item("DIASF").Cap1 = Valor
                            mCONCEPTOS.Item("DIASF").Total = Valor

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region " DVIG DIAS TRABAJADOS FINIQUITO "
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A nonzero Cap1 or the captured flag makes Cap1 the value, even when
                        ' Capturado is False.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1

                        ElseIf gPARAMS02.PagoConfianza Then
                            ' With PagoConfianza, at month end and for types other than "SA", a
                            ' period of at least 15 days with more than 15 worked caps the count
                            ' at 15. Vacation days are always subtracted: 20 worked and 3 in DVAC
                            ' give 12 when capped, 17 otherwise.
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                If (mPERIODO.Dias >= 15) And (mTRABAJADOR.DiasTrabajados > 15) Then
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
                        ' Negative results become 0.
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region " DAUS Dias Ausentismos FIN "
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim SqlWhere As String
                        Dim Valor As Integer

                        Dim mes As Integer
                        Dim anio As Integer
                        Dim FechaI As Date
                        Dim FechaF As Date

                        mes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                        anio = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
                        If mes <= 0 Then
                            mes = 12
                            anio = anio - 1
                        End If
                        FechaI = "23/" & mes & "/" & anio
                        FechaF = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString

                        Dim DATOS_P As DataTable = mTRABAJADOR.GetAusentismos()
                        If (DATOS_P IsNot Nothing) Then
                            ' Absences of types F, I, O, P, R, S and PE between the period cut-off
                            ' dates are counted, one per row; with no table the count stays 0.
                            SqlWhere = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                 "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                 "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                            Dim existing() As DataRow = DATOS_P.Select(SqlWhere)
                            Valor = existing.Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = Valor
                        ' The count is subtracted from DVIG and floored at 0, so calling this
                        ' twice in a run subtracts twice.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
#End Region

#Region " TOTA Total Nomina En Efectivo FIN "
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is rounded to whole units and the difference, rounded to cents, goes to
                ' REDO and into DEDU so that PERC − DEDU still equals TOTA. Net 1234.56 gives TOTA
                ' 1235 and REDO −0.44. Math.Round rounds halves to even, so 1234.5 gives 1234 and
                ' REDO 0.5.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim Total As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Saldo As Double = .Item("TOTA").Total - Total
                Saldo = Math.Round(Saldo, 2)
                .Item("REDO").Total = Saldo
                .Item("TOTA").Total = Total
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

#End Region


#Region " Exentos Indemnizacion "
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to EXENTOS_INDEMNIZACION_G_; the driver calls it right after 32, 32A, 32B
            ' and 33, so their totals are already set.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Procedimiento Calculo Finiquitos "
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        ' The order of calls is the contract: day counters first, then perceptions, exempt and
        ' taxable totals, tax, other deductions, provisions and final totals. Each step reads what
        ' earlier ones left in mCONCEPTOS. The methods of this class catch their own errors, so a
        ' failure in one of them is reported and the following calls still run.
        Try
            'Calcular los Niveles y los conceptos

            'Captura Conceptual *********************************************************** 
            'Primero los movimientos capturables ******************************************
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


            'Séptimo día para archivo XML
            If (mPERIODO.Categoria.Trim() = "SEMANAL") And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then 'tipo de nomina solo de cuotas sin excepción de días
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'PERCEPCIONES ****************************************************************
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
            'PERCEPCIONES **************************************************************************************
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
            ' 20A runs before 20B and 21 because it clears concept 21 and fills its Cap1 and
            ' Capturado, which decide the path 21 takes.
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
            ' Runs after all severance concepts so the exemption step sees their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C runs after 40B, so the 40B total it writes is not added to PGR1 by
            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Concept 42 is computed before 44, 44A and 54B, which all add it; 44 must precede 44A
            ' because 44 assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 45A reads DVAC, so it stays after 20A; 53 later mirrors the 45 total set just above.
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'OTRAS PERCEPCIONES
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'TOTALIZACION DE CREDITOS (PERCEPCION GRAVADA + PERCEP EXENTOS)*******************
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception, exempt and taxable totals are summed before any deduction, and the tax
            ' call below comes after them.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'DEDUCCIONES ****************************************************************
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' AplicaPagoSubs comes from the settlement record rather than from a concept.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Si no hay dias pendientes de pago se anula el cobro de infonavit
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                ' 66 is gated twice: by DVIG here and by a nonzero 56 inside the method.
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OTRAS DEDUCCIONES
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'TOTALIZACION DE PERCEPCIONES ****************************************************
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is summed a second time after deductions and provisions, before DEDU and CHEQ.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception escaping any call stops the remaining steps of the run; only the
            ' message is shown.
            Windows.Forms.MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region
#End Region

End Class
