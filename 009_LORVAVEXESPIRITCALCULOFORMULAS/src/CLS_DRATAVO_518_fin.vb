' Computes a termination settlement for one worker. Each public method fills one or a few entries
' of a shared concept collection, keyed by code strings, with Total, Exento and Gravado values,
' and ProcesarCalculoFiniquito calls them in a fixed order: day counters, then earnings,
' exemptions, the taxable base, deductions, provisions and final totals. Methods exchange data
' only through that collection, so a later method reads what an earlier one wrote, for example
' EX10 before concepts 17 and 18, or concept 42 before the savings-fund liquidations. Several
' earning methods add their taxable share into the running PGR1 total, and most take the captured
' Cap1, Cap2 or Cap3 values in place of a computed amount when a concept is marked Capturado.
' Every method catches its own exceptions and shows them in a MessageBox, so one failing concept
' does not stop the others.
Imports System.Windows.Forms

Public Class CLS_DRATAVO_518_fin
    Inherits CLS_DRATAVO_518

    Dim OPERACION As String


    ''' <summary>
    ''' Computes the overtime concepts 10 (double) and 11 (triple) and the worked holiday and Sunday
    ''' concepts 17 and 18, splitting each into exempt and taxable parts. Concepts 10, 17 and 18
    ''' share one exemption ceiling: each later concept only gets the part of the ceiling that EX10,
    ''' and then EX17, have not used. Concepts 17 and 18 therefore depend on this exact order.
    ''' Taxable amounts are added into PGR1 as they are found.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    '************************************************************************************************
                    '10.-                                                                                   HORAS EXTRAS
                    '************************************************************************************************
                    .Item("10").Total = 0.0#
                    .Item("11").Total = 0.0#
                    .Item("EX10").Total = 0.0#

                    ' The hour multiplier comes from concept 10's Cap1 even when concept 10 is not
                    ' captured, and it also scales the ceilings for 17 and 18. For example, Cap1 =
                    ' 6 gives 1 and Cap1 = 9 gives 2. IIf returns an Object, which is converted to
                    ' Integer here.
                    Dim cantidadHrs As Integer = IIf(.Item("10").Cap1 < 9.0#, 1, 2)

                    If .Item("10").Capturado Then

                        ' Hours in Cap1 are paid at twice the hourly rate, where the hourly rate
                        ' is the daily wage divided by 8. For example, SueldoDiario 400 gives 50
                        ' an hour, times 2 is 100, and 3 hours give 300. If Cap1 and Cap2 are both
                        ' non-zero, neither branch runs and Total stays at the 0 set above.
                        If .Item("10").Cap1 <> 0.0# And .Item("10").Cap2 = 0.0# Then
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8.0#) * 2.0# * .Item("10").Cap1
                        End If
                        If .Item("10").Cap1 = 0.0# And .Item("10").Cap2 <> 0.0# Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        Dim cantidadUMA As Double

                        ' The ceiling is the daily base (UMA_Diario or SalarioMinimoDf, chosen by
                        ' the concept's Exento_UMA flag) times 5 times the hour multiplier. For
                        ' example, a base of 100 with multiplier 1 gives 500.
                        cantidadUMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0# * cantidadHrs

                        ' A worker earning at or below SalarioMinimoDf gets the whole amount as
                        ' exempt, so Gravado ends at 0 and nothing is added to PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Otherwise half the amount is exempt, up to the ceiling. For example,
                            ' with a ceiling of 500, a Total of 300 gives EX10 = 150 and taxable
                            ' 150. A Total of 1400 has a half of 700, which exceeds 500, so EX10 =
                            ' 500 and 900 goes to PGR1.
                            If (.Item("10").Total / 2.0#) <= cantidadUMA Then
                                .Item("EX10").Total = .Item("10").Total / 2.0#
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2.0#)
                                .Item("10").Exento = .Item("10").Total / 2.0#
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                .Item("EX10").Total = cantidadUMA
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - cantidadUMA)
                                .Item("10").Exento = cantidadUMA
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If

                    End If

                    '************************************************************************************************
                    '11.-                                                                             HORAS EXTRAS TRIPLE
                    '************************************************************************************************
                    If .Item("11").Capturado Then
                        ' Triple overtime is the hourly rate times 3 times the hours in Cap1. It
                        ' is fully taxable and goes straight into PGR1. For example, 400 / 8 × 3 ×
                        ' 2 hours = 300.
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8.0#) * 3.0# * .Item("11").Cap1
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                        .Item("11").Exento = 0.0#
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    '************************************************************************************************
                    '17.-                                                                   FESTIVO SINDICAL TRABAJADO
                    '************************************************************************************************
                    If .Item("17").Capturado Then
                        ' Days in Cap1 are paid at double the daily wage, while a direct amount
                        ' can be captured in Cap2. If both are set, Total is left as it was
                        ' before.
                        If .Item("17").Cap1 <> 0.0# And .Item("17").Cap2 = 0.0# Then
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2.0# * .Item("17").Cap1
                        End If
                        If .Item("17").Cap1 = 0.0# And .Item("17").Cap2 <> 0.0# Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        Dim cantidadUMA As Double
                        ' This uses the same formula and hour multiplier as concept 10, so the
                        ' ceiling matches the one EX10 was measured against.
                        cantidadUMA = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0# * cantidadHrs

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Concept 17's exempt half is tested together with EX10, which is
                            ' already used. For example, with a ceiling of 500, EX10 = 150 and a
                            ' Total of 800: 400 + 150 = 550 exceeds 500. So EX17 = 350, Gravado =
                            ' 450, and 450 is added to PGR1.
                            If (.Item("17").Total / 2.0# + .Item("EX10").Total) <= cantidadUMA Then
                                .Item("EX17").Total = .Item("17").Total / 2.0#
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2.0#)
                                .Item("17").Exento = .Item("17").Total / 2.0#
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                ' EX17 is whatever ceiling remains after EX10. The taxable part is
                                ' Total minus that remainder.
                                .Item("EX17").Total = cantidadUMA - .Item("EX10").Total
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = cantidadUMA - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If

                        End If
                    End If
                    '************************************************************************************************
                    '18.-                                                                   DOMINICAL SINDICAL TRABAJADO
                    '************************************************************************************************
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0.0# And .Item("18").Cap2 = 0.0# Then
                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2.0# * .Item("18").Cap1
                        End If
                        If .Item("18").Cap1 = 0.0# And .Item("18").Cap2 <> 0.0# Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        Dim cantidadUMA As Double
                        ' The ceiling is computed again from concept 18's own Exento_UMA flag but
                        ' with the same multiplier.
                        cantidadUMA = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0# * cantidadHrs

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Concept 18 sees the ceiling reduced by both EX10 and EX17, so it
                            ' only receives what the earlier two left. This is why 17 must be
                            ' processed before 18.
                            If (.Item("18").Total / 2.0# + .Item("EX10").Total + .Item("EX17").Total) <= cantidadUMA Then
                                .Item("EX18").Total = .Item("18").Total / 2.0#
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2.0#)
                                .Item("18").Exento = .Item("18").Total / 2.0#
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = cantidadUMA - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = cantidadUMA - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If

                        End If
                    End If
                    '************************************************************************************************

                End With
            End With


        Catch ex As Exception
            ' An exception skips the rest of this method only. The totals already written stay in
            ' the collection and the caller carries on.
            System.Windows.Forms.MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium (concept 19) as days × daily wage × PrimaDominical, with one
    ''' daily base per Sunday exempt. Cap2 is used directly without any exclusion checks. The Cap1
    ''' path first drops workers whose type, department or position is on an exclusion list, or
    ''' whose rest day is Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' The method runs when either day count is non-zero or the concept is
                    ' captured. If it is captured but both counts are zero, no branch computes
                    ' anything.
                    If .Item("19").Cap1 <> 0.0# Or .Item("19").Cap2 <> 0.0# Or .Item("19").Capturado Then

                        ' Cap2 takes priority over Cap1. For example, Cap2 = 2, SueldoDiario 400
                        ' and PrimaDominical 0.25 give 200. With a base of 100 the exempt limit is
                        ' 200, so the whole 200 is exempt.
                        If .Item("19").Cap2 <> 0.0# Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim cantidadUMA As Double
                            cantidadUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Only the excess over one daily base per Sunday is taxable and added
                            ' to PGR1. For example, a Total of 300 against a limit of 200 puts 100
                            ' into PGR1.
                            If .Item("19").Total > (cantidadUMA * .Item("19").Cap2) Then
                                .Item("EX19").Total = (cantidadUMA * .Item("19").Cap2)
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (cantidadUMA * .Item("19").Cap2))
                                .Item("19").Exento = (cantidadUMA * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else

                            If .Item("19").Cap1 <> 0.0# Then
                                ' As in the payroll, the worker's trimmed code matches only as
                                ' a whole comma-wrapped entry of the list. A match clears the
                                ' captured flag and leaves through Exit Try with no amount computed.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Try
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Try
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Try

                                ' A worker who rests on Sunday is treated like an excluded one.
                                ' The flag is cleared and the method leaves with Total untouched.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Try


                                ' This mirrors the Cap2 branch but uses Cap1 as the Sunday count.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim cantidadUMA As Double
                                cantidadUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (cantidadUMA * .Item("19").Cap1) Then
                                    .Item("EX19").Total = (cantidadUMA * .Item("19").Cap1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (cantidadUMA * .Item("19").Cap1))
                                    .Item("19").Exento = (cantidadUMA * .Item("19").Cap1)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes proportional vacation pay (concept 20A), records its day count in DVAC, and seeds
    ''' concept 21 with those days for the vacation-premium step that follows. A captured 20A uses
    ''' Cap1 as days or Cap2 as an amount. Otherwise settlement type F09 takes a day count from a
    ''' table looked up by completed years, while every other type prorates the yearly entitlement
    ''' over the days since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    ' A captured 20A is fully taxable and added to PGR1. Concept 21 is left as the
                    ' user set it.
                    If .Item("20A").Capturado Then


                        ' A non-zero Cap1 is read as days at the daily wage. Otherwise Cap2 is
                        ' taken as the amount, and Cap1 may stay 0, which then becomes DVAC below.
                        If .Item("20A").Cap1 <> 0.0# Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If

                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                        .Item("20A").Exento = 0.0#
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else

                        ' Concept 21's Cap1 and Capturado are cleared so that the block at the end
                        ' fills it with the days computed here, unless its Cap3 is non-zero.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            mCONCEPTOS("21").Cap1 = 0.0#
                            mCONCEPTOS("21").Capturado = False

                            Dim DiasProp As Double
                            Dim DiasPend As Integer

                            DiasProp = 0.0#


                            Dim FechaIni As Date

                            ' The counting starts at the anniversary returned by
                            ' fnUltimoAniversario for the hire date. If the termination date falls
                            ' before that anniversary, the start moves back one year.
                            FechaIni = fnUltimoAniversario(mFINIQUITO.FechaIngreso)


                            If mFINIQUITO.FechaBaja < FechaIni Then
                                FechaIni = DateAdd(DateInterval.Year, -1, FechaIni)
                            End If

                            ' The day count includes both ends. For example, a start of 1 March
                            ' and termination on 31 March give 31 days.
                            DiasPend = DateDiff(DateInterval.Day, FechaIni, mFINIQUITO.FechaBaja) + 1
                            Dim FactorDiario As Double
                            ' The yearly vacation entitlement is spread over 365 days. For
                            ' example, 12 days of entitlement and 73 days since the anniversary
                            ' give 12 / 365 × 73 = 2.4 days. At SueldoDiario 400 that is 960.
                            FactorDiario = mTRABAJADOR.PrestacionVacaciones / 365

                            Dim cantidad As Double = 0.0#
                            Dim Importe As Double = 0.0#

                            cantidad = cantidad + (FactorDiario * DiasPend)
                            Importe = cantidad * mTRABAJADOR.SueldoDiario

                            Dim Prima As Double = (.Item("20A").Total * mTRABAJADOR.PrestacionPrimaVacacional) / 100

                            ' Cap1 keeps the fractional days, because DVAC and concept 21 both
                            ' read it after this branch.
                            .Item("20A").Cap1 = cantidad
                            .Item("20A").Total = Importe

                            ' The proportional amount is entirely taxable and is added to PGR1.
                            .Item("PGR1").Total = .Item("PGR1").Total + (Importe)
                            .Item("20A").Exento = 0.0#
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            'INCISO G)

                            mCONCEPTOS("21").Cap1 = 0.0#
                            mCONCEPTOS("21").Capturado = False


                            ' The inclusive day span is integer-divided by 365 to get whole years,
                            ' with a minimum of 1. For example, 800 days give 2, and 200 days give
                            ' 0, which becomes 1.
                            Dim DiasProp As Integer
                            DiasProp = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            DiasProp = DiasProp \ 365

                            DiasProp = Int(DiasProp)

                            DiasProp = IIf(DiasProp <= 0, 1, DiasProp)


                            Dim cantidad As Double = 0.0#
                            Dim Importe As Double = 0.0#


                            ' The F09 day count comes from FactoresDiferentes for the company, the
                            ' codes "SAE" and "SA", and the year count. It reads the
                            ' VACACIONES_DIF column of the first row, and DBNull counts as 0. If
                            ' Nothing comes back, the amount stays 0. An empty table makes Rows(0)
                            ' throw, which lands in the Catch and skips DVAC.
                            Dim vDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasProp)
                            If Not vDiferentes Is Nothing Then

                                Dim vRows As DataRow
                                vRows = vDiferentes.Rows(0)

                                cantidad = IIf(Not IsDBNull(vRows.Item("VACACIONES_DIF")), vRows.Item("VACACIONES_DIF"), 0)

                            End If

                            ' In this branch the amount goes into Total and Gravado but PGR1 is
                            ' not touched.
                            .Item("20A").Cap1 = cantidad
                            .Item("20A").Total = cantidad * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0.0#
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If

                    End If


                    ' DVAC carries the vacation days to later steps, such as the effective-day
                    ' count in p_45A_ComplementoVales_FIN_.
                    mCONCEPTOS("DVAC").Total = .Item("20A").Cap1

                    ' Concept 21 is seeded only when none of Cap3, Cap1 or Capturado is already
                    ' set. After either computed branch it gets the 20A days and Capturado = True,
                    ' so p_21_PRIMA_VACACIONAL_FIN_ then takes its captured path.
                    If mCONCEPTOS("21").Cap3 = 0.0# And mCONCEPTOS("21").Capturado = False Then
                        If mCONCEPTOS("21").Cap1 = 0.0# And mCONCEPTOS("21").Capturado = False Then
                            mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS("21").Capturado = True
                        End If
                    End If

                Catch ex As Exception
                    Windows.Forms.MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Pays out the remaining vacation balance (concept 20B) as days × daily wage, entirely taxable
    ''' and not added to PGR1. The days come from Cap1 when captured. Otherwise, when the settlement
    ''' says PagaVac = "SI", they come from the first matching row of gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mFINIQUITO

                        Dim vRows() As DataRow
                        Dim vDias As Integer = 0
                        Dim vPeriodo As Integer = 0
                        Dim vCumple As Integer = 0


                        ' The captured days go into an Integer, so VB rounds them half to even.
                        ' For example, 2.5 becomes 2 and 3.5 becomes 4.
                        If mCONCEPTOS("20B").Capturado Then
                            vDias = mCONCEPTOS("20B").Cap1
                        Else
                            If mFINIQUITO.PagaVac = "SI" Then
                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter stays a valid string literal. Without a matching row, all
                                ' three values stay 0.
                                vRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                                If vRows.Length > 0 Then
                                    vDias = vRows(0)("SALDO")
                                    vPeriodo = vRows(0)("PRESTACION")
                                    vCumple = vRows(0)("DURACION")

                                    mCONCEPTOS("20B").Cap1 = vDias
                                    mCONCEPTOS("20B").Cap2 = vPeriodo
                                    mCONCEPTOS("20B").Cap3 = vCumple
                                End If
                            End If
                        End If

                        ' Cap1 to Cap3 are always rewritten from the locals. On the captured path
                        ' vPeriodo and vCumple are still 0, so captured Cap2 and Cap3 end up as 0.
                        mCONCEPTOS("20B").Cap1 = vDias
                        mCONCEPTOS("20B").Cap2 = vPeriodo
                        mCONCEPTOS("20B").Cap3 = vCumple
                        ' For example, 6 days of balance at SueldoDiario 400 give a Total of 2400,
                        ' all taxable.
                        mCONCEPTOS("20B").Total = vDias * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("20B").Exento = 0.0#
                        mCONCEPTOS("20B").Gravado = mCONCEPTOS("20B").Total
                    End With
                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses how the vacation premium (concept 21) is computed. Any capture or a non-zero Cap3
    ''' sends it to the captured routine, and everything else to the proportional one.
    ''' p_20A_VacacionesProporcion runs first and may have set the capture, so which routine runs
    ''' depends on that earlier call. The nested With blocks do not change the calls.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS("21").Capturado Or mCONCEPTOS("21").Cap3 <> 0.0# Then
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
    ''' Computes the year-end bonus (concept 30) and its exemption. A captured value is taken as an
    ''' amount from Cap1 or Cap2. Otherwise F09 settlements use a table lookup by completed years,
    ''' and other types prorate PrestacionAguinaldo over the days worked this calendar year minus
    ''' certain absences. The exemption is then capped at 30 daily bases less what has already been
    ''' exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("30").Capturado Then

                        ' Both Cap1 and Cap2 are read as amounts, not days. If neither is set,
                        ' Total becomes 0.
                        If .Item("30").Cap1 <> 0.0# Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0.0# Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0.0#
                        End If

                    Else

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then										'SI NO ES FINIQUITO INCISO G

                            Dim FechaInicio As Date
                            Dim Dias As Integer
                            Dim FactorDiario, FactorPeriodo, Importe, Cantidad As Double
                            Dim vAusentismos As DataTable
                            Dim vFiltro As String
                            Dim vCont As Integer

                            ' The year comes from the termination date. Day and month are
                            ' both 01, so the text converts to 1 January under either
                            ' day-month order.
                            FechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                            ' A worker hired during the termination year counts from the hire date
                            ' instead of 1 January. The >= also covers a hire on 1 January itself.
                            If mFINIQUITO.FechaIngreso >= FechaInicio Then
                                FechaInicio = mFINIQUITO.FechaIngreso
                            End If

                            ' If no absence table comes back, vCont stays at its default of 0. The
                            ' count then covers every calendar day in the range.
                            vAusentismos = mTRABAJADOR.GetAusentismos()
                            If Not vAusentismos Is Nothing Then
                                ' The dates are written as # literals in month/day/year order, as
                                ' the DataTable expression syntax reads them. Each matching row
                                ' counts as one day off for types F, P, X or S.
                                vFiltro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND " & _
                                          "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                          "(tipo_ausentismo IN ('F','P','X','S'))"
                                vCont = vAusentismos.Select(vFiltro).Length
                            End If

                            ' For example, counting from 1 January to 31 March of a non-leap year
                            ' gives 90 days. With 2 absences that leaves 88 days.
                            Dias = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1 - vCont
                            ' Continuing the example, PrestacionAguinaldo 15 gives 15 / 365 × 88 ≈
                            ' 3.616 days. Cap1 stores that value, and at SueldoDiario 400 Total ≈
                            ' 1446.58.
                            FactorDiario = mTRABAJADOR.PrestacionAguinaldo / 365.0#
                            Importe = FactorDiario * Dias * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap1 = FactorDiario * Dias
                            .Item("30").Total = Importe

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then										'INCISO G) AGUINALDO

                            ' Whole years are computed as in the F09 vacation branch: the
                            ' inclusive days are divided by 365, with a minimum of 1 year.
                            Dim DiasProp As Integer
                            DiasProp = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            DiasProp = DiasProp \ 365

                            DiasProp = Int(DiasProp)

                            DiasProp = IIf(DiasProp <= 0, 1, DiasProp)

                            Dim Cantidad As Integer = 0

                            ' The AGUINALDO_DIF value goes into an Integer, so a fractional table
                            ' value is rounded half to even before it is multiplied by the wage.
                            Dim vDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasProp)
                            If Not vDiferentes Is Nothing Then

                                Dim vRows As DataRow
                                vRows = vDiferentes.Rows(0)

                                Cantidad = IIf(Not IsDBNull(vRows.Item("AGUINALDO_DIF")), vRows.Item("AGUINALDO_DIF"), 0)

                            End If

                            .Item("30").Cap1 = Cantidad
                            .Item("30").Total = Cantidad * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                    '*EXENCION
                    Dim CantidadUMA As Double


                    ' The yearly exemption for this concept is 30 daily bases, using UMA_Diario or
                    ' SalarioMinimoDf according to Exento_UMA.
                    CantidadUMA = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30.0#, gPARAMS02.SalarioMinimoDf * 30.0#)

                    ' Amounts already exempted this year (EX30's annual accumulation) are taken
                    ' off, and the result is floored at 0. For example, 3000 − 1000 = 2000
                    ' remains. A Total of 2500 then gives Exento 2000 and Gravado 500.
                    CantidadUMA = CantidadUMA - mANUALES("EX30").AcumuladoAnual
                    CantidadUMA = IIf(CantidadUMA < 0.0#, 0.0#, CantidadUMA)


                    If .Item("30").Total > CantidadUMA And CantidadUMA > 0.0# Then
                        .Item("EX30").Total = CantidadUMA
                        .Item("30").Exento = CantidadUMA
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ' When the bonus fits inside the remaining exemption, it is entirely exempt.
                    ' If nothing remains, the whole amount is taxable. This method never adds to
                    ' PGR1.
                    ElseIf .Item("30").Total <= CantidadUMA And CantidadUMA > 0.0# Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf CantidadUMA = 0.0# Then
                        .Item("EX30").Total = 0.0#
                        .Item("30").Exento = 0.0#
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If

                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the indemnity (concept 32) as days and amount, leaving exemptions to
    ''' c_EXENTOS_INDEMNIZACION_ later. A capture is honoured only outside settlement type F05.
    ''' Otherwise the settlement's fields are tried in order: a fixed amount, months (30 days each),
    ''' days, then seniority days. Non-F05 settlements price the days at SueldoDiario, while F05
    ''' prices them at Cap3 instead.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS("32")

                ' When concept 32 is captured, F05 still goes to the computed branch, so a
                ' captured Cap3 there serves as the daily rate.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3

                    Else
                        .Total = 0.0#
                    End If

                Else

                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0.0# Then
                            ' A fixed amount is converted back into days for Cap1. For example,
                            ' 12000 at SueldoDiario 400 gives 30 days. A zero divisor in a Double
                            ' division yields Infinity rather than an exception. If none of the
                            ' four fields is set, Total keeps its earlier value.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0# Then
                            ' Months count as 30 days each. For example, 3 months at 400 a day
                            ' give Cap1 = 90 and Total = 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30.0#
                            .Total = mFINIQUITO.IndemnizacionMeses * 30.0# * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0.0# Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0.0# Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' This repeats the same priority, with Cap3 in place of SueldoDiario.
                        If mFINIQUITO.AntiguedadMonto <> 0.0# Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0# Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30.0#
                            .Total = mFINIQUITO.IndemnizacionMeses * 30.0# * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0.0# Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0.0# Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If

                End If

            End With


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the twenty-days-per-year indemnity (concept 32A), which is fully taxable. The
    ''' number of years comes from Cap1 when captured, or else from the settlement's seniority days.
    ''' Days and amount are then set only for settlement type F03 or for workers whose Antiguedad is
    ''' 15 or more.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim UMA As Double

            UMA = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim AñosIndemnizados As Double


            ' Captured years still pass through the F03 and 15-year block below, which replaces
            ' the captured Cap2 total when it applies.
            If mCONCEPTOS("32A").Capturado Then
                AñosIndemnizados = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ' Seniority days become years. A fraction of 0.49 or more rounds up to the next
                ' whole year, and any smaller fraction is kept as it is. For example, 1280 days
                ' give 3.507, which becomes 4, while 1200 days stay at 3.288.
                AñosIndemnizados = mFINIQUITO.AntiguedadDias

                AñosIndemnizados = AñosIndemnizados / 365.0#

                ' Decimal.Truncate receives the Double through an implicit conversion to Decimal
                ' and returns the whole-year part.
                If (AñosIndemnizados - Decimal.Truncate(AñosIndemnizados)) >= 0.49 Then
                    AñosIndemnizados = Decimal.Truncate(AñosIndemnizados) + 1
                Else
                    AñosIndemnizados = mFINIQUITO.AntiguedadDias / 365.0#

                End If


            End If

            ' With zero years, or when neither condition holds, Cap1 and Total stay as they were.
            ' Only Exento and Gravado are rewritten after this block.
            If AñosIndemnizados > 0.0# Then


                ' The F03 and 15-year checks are independent, so both can run. They write the same
                ' formula, so the result is the same either way.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = AñosIndemnizados * (mTRABAJADOR.Antiguedad * 365.0#)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                End If
                If mTRABAJADOR.Antiguedad >= 15.0# Then
                    mCONCEPTOS("32A").Cap1 = AñosIndemnizados * (mTRABAJADOR.Antiguedad * 365.0#)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)

                End If
            End If

            ' The whole amount is treated as taxable here.
            mCONCEPTOS("32A").Exento = 0.0#
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the retirement bonus (concept 32B) to Cap1 only when captured. Otherwise its Total is
    ''' left untouched, and Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Computes the seniority premium (concept 33). The daily wage used is capped at twice the
    ''' daily base, which is UMA_Diario or SalarioMinimoDf according to AplicaUma. A capture gives
    ''' days in Cap1 or an amount in Cap2. Otherwise the premium is computed only for F03
    ''' settlements or workers with Antiguedad of 15 or more, as PrimaAntiguedad days per year times
    ''' rounded years.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try


            Dim UMA As Double

            UMA = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then

                If mCONCEPTOS("33").Cap1 <> 0.0# Then
                    ' The wage is effectively min(SueldoDiario, 2 × base). For example, a base of
                    ' 100 and a wage of 400 price each day at 200, so Cap1 = 12 gives 2400.
                    If mTRABAJADOR.SueldoDiario > (UMA * 2.0#) Then
                        'Si SALARIO > 2UMA
                        'Prima antigüedad * 2UMA
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (UMA * 2.0#)
                    Else
                        'Si SALARIO <= 2UMA
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS("33").Cap2 <> 0.0# Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0.0#
                End If


            Else

                ' If neither condition below holds, concept 33 keeps its previous Cap1 and Total.
                Dim Antiguedad As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antiguedad = mFINIQUITO.Antiguedad

                    ' Unlike concept 32A, a fraction under 0.49 is truncated here. For example,
                    ' 7.6 years become 8 and 7.3 become 7.
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    ' For example, 8 years, PrimaAntiguedad 12 and a capped wage of 200 give 200 ×
                    ' 12 × 8 = 19200.
                    If mTRABAJADOR.SueldoDiario > (UMA * 2.0#) Then
                        'Si SALARIO > 2UMA
                        'Prima antigüedad * 2UMA * Antigüedad
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (UMA * 2.0#) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        'Si SALARIO <= 2UMA
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If

                End If
                ' This repeats the F03 calculation for long-service workers. When both conditions
                ' hold, the second pass writes the same result.
                If mTRABAJADOR.Antiguedad >= 15.0# Then
                    Antiguedad = mFINIQUITO.Antiguedad


                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > (UMA * 2.0#) Then
                        'Si SALARIO > 2UMA
                        'Prima antigüedad * 2UMA * Antigüedad
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (UMA * 2.0#) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        'Si SALARIO <= 2UMA
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the punctuality bonus (concept 40B) from Cap1 when captured. It then adds 40B's Total
    ''' to PGR1 and marks it all taxable. Without a capture, whatever Total 40B already holds, such
    ''' as one left by p_40_PremioPuntualidad, is still added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' This addition runs on every call, so calling the method a second time would
                ' count 40B twice in PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0.0#
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the attendance bonus (concept 41A) when captured and copies it into 53E. In every case
    ''' it adds 41A's Total to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' A captured amount in Cap2 takes priority over Cap1, and both are read as
                    ' money, not days.
                    If .Item("41A").Cap2 <> 0.0# Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' Concept 53E mirrors 41A only on the captured path. Without a capture it is
                    ' not touched.
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0.0#
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 41C from captured days × daily wage and writes the same amount into 40B
    ''' with no exemption. 41C is then added to PGR1 as fully taxable. This runs after
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so 40B's new Total is not the one that method added to
    ''' PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("41C").Capturado Then
                        ' For example, Cap1 = 2 at SueldoDiario 400 gives 800 for both 41C and
                        ' 40B.
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0.0#
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                    .Item("41C").Exento = 0.0#
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the worker's savings fund (concept 44) and starts the EX44 exempt total. When
    ''' captured, the first non-zero of Cap1 to Cap3 is the amount. Otherwise the amount is the fund
    ''' balance under saldo code "54" plus this run's concept 42. Either way the whole amount is
    ''' exempt. p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 afterwards, so this method must run
    ''' first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("44")
                ' The Cap fields are tried in order and the first non-zero one wins. If all are
                ' zero, the amount is 0.
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If

                    ' EX44 is assigned, not added to, so it resets whatever an earlier pass left
                    ' there.
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento

                Else

                    'LIQUIDACI0N POR FINIQUITO DE FONDO DE AHORRO DEL TRABAJADOR
                    '= SALDO DE FONDO
                    If Not mSALDOS("54") Is Nothing Then
                        ' If no "54" balance exists, Total and Exento keep their previous values
                        ' and only concept 42 is added on top.
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    '+ NOMINA ENTERA
                    .Total = .Total + mCONCEPTOS("42").Total

                    '+ EXENTO DE UMA
                    .Exento = .Exento + mCONCEPTOS("42").Total
                    ' For example, a balance of 5000 plus concept 42 of 300 gives Total 5300, all
                    ' exempt, so EX44 = 5300.
                    mCONCEPTOS("EX44").Total = .Exento

                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the company's savings-fund contribution (concept 44A) the same way as concept 44,
    ''' using saldo code "54A". Its exempt part is added onto EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If
                    .Exento = .Total
                    ' EX44 accumulates here. For example, 5300 from concept 44 plus 5300 from this
                    ' concept gives 10600.
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento
                Else

                    'LIQUIDACI0N POR FINIQUITO DE FONDO DE AHORRO DE LA EMPRESA
                    '= SALDO DE FONDO
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    '+ NOMINA ENTERA
                    .Total = .Total + mCONCEPTOS("42").Total

                    '+ EXENTO DE UMA
                    .Exento = .Exento + mCONCEPTOS("42").Total
                    ' The same accumulation applies on the computed path. This relies on p_44
                    ' having reset EX44 earlier in the run.
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento

                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes grocery vouchers (concept 45) and mirrors them into concept 49 with the same exempt
    ''' split. A capture is used in full and fully exempt. Otherwise the amount is wage × voucher
    ''' days × a factor chosen by worker type, and the exemption is capped at 30 daily bases.
    ''' d_53_VALES_DESPENSA_FIN later copies 45's Total as a deduction.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim rTRABAJADOR As Double
                        rTRABAJADOR = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        rTRABAJADOR = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        'DIAS DE VALES
                        Dim DiasTrab, DiasVales As Integer
                        ' Worked days prefer DNOM whenever it is non-zero and fall back to DVIG.
                        ' For example, DVIG 10 and DNOM 15 give 15, and if both are 0 the count is
                        ' 0. The Double totals go into an Integer using half-to-even rounding.
                        If .Item("DVIG").Total <> 0.0# And .Item("DNOM").Total = 0.0# Then DiasTrab = .Item("DVIG").Total
                        If .Item("DVIG").Total = 0.0# And .Item("DNOM").Total <> 0.0# Then DiasTrab = .Item("DNOM").Total
                        If .Item("DVIG").Total <> 0.0# And .Item("DNOM").Total <> 0.0# Then DiasTrab = .Item("DNOM").Total
                        ' Voucher days add SEPD and DPEND to the worked days.
                        DiasVales = DiasTrab + (.Item("SEPD").Total) + .Item("DPEND").Total
                        Dim CantUMA As Double
                        ' The exemption cap is 30 daily bases, using UMA_Diario or SalarioMinimoDf
                        ' according to Exento_UMA.
                        CantUMA = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.0#

                        Dim ImporUMA As Double = 0.0#

                        ' Total is reset first, so a failure below leaves 0 rather than a stale
                        ' amount.
                        .Item("45").Total = ImporUMA

                        ' On the captured path Cap1 becomes the whole amount and is fully exempt
                        ' in concept 49. Concept 45's own Exento and Gravado are not set on this
                        ' path.
                        If .Item("45").Capturado Then


                            ImporUMA = .Item("45").Cap1
                            .Item("45").Total = ImporUMA

                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = ImporUMA
                            .Item("49").Exento = ImporUMA
                            .Item("49").Gravado = .Item("49").Total - .Item("EX49").Total

                        Else

                            Dim vFactor As Double
                            ' Worker types whose trimmed code starts with "S" use ValesDespensaSp,
                            ' and all others use ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                vFactor = gPARAMS02.ValesDespensaSp
                            Else
                                vFactor = gPARAMS02.ValesDespensaCp
                            End If

                            ' For example, 400 × 30 days × a factor of 0.1 gives 1200. Against a
                            ' cap of 3000 it is all exempt. An amount of 3600 would leave 600
                            ' taxable.
                            ImporUMA = (mTRABAJADOR.SueldoDiario * DiasVales * vFactor)

                            .Item("45").Total = ImporUMA

                            Dim Exento As Double
                            Exento = IIf(.Item("45").Total <= CantUMA, .Item("45").Total, CantUMA)

                            ' Concept 49 mirrors concept 45's total and exempt split. Neither is
                            ' added to PGR1 here.
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = Exento
                            .Item("49").Exento = Exento
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                            .Item("45").Exento = Exento
                            .Item("45").Gravado = .Item("45").Total - Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement (concept 45A), which is paid only when captured. It is
    ''' either a fixed Cap2 amount or a monthly Cap1 amount prorated over 30 days by effective days
    ''' and capped at 30 daily bases. The result is fully taxable and added to PGR1. Effective days
    ''' include DVAC, which p_20A_VacacionesProporcion sets earlier in the run.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS


                            .Item("45A").Total = 0.0#

                            mTRABAJADOR.LoadKardexBasico()

                            Dim DiasMes As Double
                            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                            '(FALTAS  + SEPTIMOS  +PENDIENTES) - Faltas Injustificadas  +Permiso  Sin Sueldo

                            'Dias Efectivos (imss)
                            Dim Dias_Efe_IMSS As Double
                            ' Effective days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, all
                            ' taken from this run's totals.
                            Dias_Efe_IMSS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            Dias_Efe_IMSS = Dias_Efe_IMSS - .Item("DAUS").Total
                            Dias_Efe_IMSS = Dias_Efe_IMSS + .Item("DIASO").Total

                            'Dias Acumulados Mensual (imss)
                            Dim Dias_Acu_IMSS As Double
                            ' The same sum is built from the monthly accumulations held in
                            ' mANUALES.
                            Dias_Acu_IMSS = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            Dias_Acu_IMSS = Dias_Acu_IMSS - mANUALES("DAUS").AcumuladoMensual
                            Dias_Acu_IMSS = Dias_Acu_IMSS + mANUALES("DIASO").AcumuladoMensual


                            Dim CantUMA As Double
                            ' The cap is 30 daily bases, chosen by AplicaUma, rounded to whole
                            ' units. Math.Round rounds half to even by default, so 3112.5 becomes
                            ' 3112.
                            CantUMA = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.0#

                            CantUMA = Math.Round(CantUMA, 0)


                            ' Without a capture, Total stays at the 0 set at the start, and 0 is
                            ' added to PGR1.
                            If .Item("45A").Capturado Then
                                If .Item("45A").Cap2 <> 0.0# Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    ' For example, Cap1 3000 for 12 effective days gives 3000 / 30
                                    ' × 12 = 1200, which is under a cap of 3000. Only this
                                    ' prorated path is capped; a Cap2 amount is not.
                                    .Item("45A").Total = .Item("45A").Cap1 / 30.0# * Dias_Efe_IMSS
                                    If .Item("45A").Total > CantUMA Then .Item("45A").Total = CantUMA
                                End If
                            End If


                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                            .Item("45A").Exento = 0.0#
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
    ''' Settles the savings-box balance (concept 49Y) from the first non-zero captured Cap value.
    ''' Otherwise it uses the balance under saldo code "64". Without that balance, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("49Y")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If
                Else
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the savings-box interest (concept 49Z) only from a capture, taking the first non-zero
    ''' Cap value. Otherwise Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("49Z")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable income-tax step for the settlement. It passes everything, including the
    ''' AplicaPagoSubs flag taken from the settlement, to CalculaISRFiniquitoIncisoC and only adds
    ''' the message box on failure.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the voucher deduction (concept 53) from captured Cap1. Otherwise it equals concept 45's
    ''' Total, floored at 0, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0.0# Then
                        .Item("53").Total = 0.0#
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
    ''' Computes the savings-fund refund (concept 54B). A capture takes the first non-zero Cap
    ''' value. Otherwise it is both fund balances plus twice concept 42, less what 54B has already
    ''' accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim AcumAnualFO As Double
            AcumAnualFO = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS("54B")
                    If .Capturado Then
                        If .Cap1 <> 0.0# Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0.0# Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0.0# Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0#
                        End If

                    Else
                        If Not mSALDOS("54") Is Nothing Then
                            ' The sum is built only when a "54" balance exists, and a missing
                            ' "54A" balance counts as 0. For example, 5000 + 5000 + 2 × 300 − 1000
                            ' = 9600.
                            .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0.0#, mSALDOS("54A").Saldo) + (mCONCEPTOS("42").Total * 2.0#) - AcumAnualFO
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee deduction (concept 58). It is reset to 0, then set from Cap1 when
    ''' captured. Otherwise, and only when DVIG is non-zero, it is either the fixed
    ''' CuotaSindicalMonto or 3% of the daily wage over the worker's valid days, depending on
    ''' company, branch and CategoriaFactor.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                With mTRABAJADOR

                    Dim TopeSindical As Double
                    TopeSindical = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS("58").Total = 0.0#

                    If mCONCEPTOS("58").Capturado Then
                        mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                    ElseIf mCONCEPTOS("DVIG").Total <> 0.0# Then
                        ' The fixed amount applies to category "S" workers when CuotaSindicalMonto
                        ' is non-zero and the company is outside the listed codes, or to company
                        ' "005" at any branch other than "005". And and Or evaluate every operand.
                        If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0# And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009")) Or _
                           (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' Other category "S" workers pay a percentage over DVIG + DPEND − DAUS.
                        ' For example, 400 × 0.03 × 12 days = 144. Workers in any other category
                        ' keep 0.
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            Dim DVigente As Double
                            DVigente = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                            mCONCEPTOS("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * DVigente
                        End If
                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 58A only for companies "009" or "012", category "S", with at least one
    ''' payroll day in DNOM. A capture uses Cap1. Otherwise the deduction tops the month's
    ''' accumulated amount up to 69. For example, 40 already taken gives 29. When 69 or more has
    ''' been taken, Total is not changed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1.0#) Then
                            If mCONCEPTOS("58A").Capturado Then
                                mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                            Else
                                If mANUALES("58A").AcumuladoMensual < 69.0# Then
                                    mCONCEPTOS("58A").Total = 69.0# - mANUALES("58A").AcumuladoMensual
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
    ''' Follows the same rule as concept 58A for concept 58B, with a monthly target of 5. For
    ''' example, 2 already taken gives 3. When 5 or more has been taken, Total is not changed.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1.0#) Then
                            If mCONCEPTOS("58B").Capturado Then
                                mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                            Else
                                If mANUALES("58B").AcumuladoMensual < 5.0# Then
                                    mCONCEPTOS("58B").Total = 5.0# - mANUALES("58B").AcumuladoMensual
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
    ''' Computes the housing insurance deduction (concept 66) only when concept 56 has a non-zero
    ''' Total this run, and otherwise sets it to 0. A capture takes the first non-zero Cap value.
    ''' Otherwise it tops the two-month accumulation up to PolizaSeguroInfonavit and floors at 0.
    ''' For example, a policy of 30 with 20 accumulated gives 10. The orchestrator calls this only
    ''' when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mANUALES
                With mCONCEPTOS
                    If .Item("56").Total <> 0.0# Then
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 <> 0.0# Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0.0# Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0.0# Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            If (mANUALES("66").AcumuladoBimestral) < gPARAMS02.PolizaSeguroInfonavit Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - (mANUALES("66").AcumuladoBimestral)
                            Else
                                .Item("66").Total = 0.0#
                            End If

                        End If
                    Else
                        .Item("66").Total = 0.0#
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the overdraft deduction (concept 99) from captured Cap1. Otherwise its Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Overridable count of sick-leave days (concept DINCAP). A capture uses Cap1. Otherwise it
    ''' counts absence rows of type "I" inside the period window. The window uses the cut-off dates
    ''' when TipoCorteIncapacidades is "A", and the calendar dates of the period otherwise.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim FechaInicio, FechaFin As Date
                    Dim vAusentismos As DataTable
                    Dim vFiltro As String

                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaFin = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaFin = mPERIODO.FechaFinal
                        End If

                        ' A last movement date that falls inside the window moves the window's
                        ' start to that date, so days before it are not counted.
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        vAusentismos = mTRABAJADOR.GetAusentismos()
                        If Not vAusentismos Is Nothing Then
                            vFiltro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND " & _
                                      "(fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") & "#) AND " & _
                                      "(tipo_ausentismo IN ('I'))"
                            ' Each matching row counts as one day. If no absence table comes back,
                            ' the count stays 0.
                            Dias = vAusentismos.Select(vFiltro).Length
                        End If

                        .Item("DINCAP").Total = Dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable count of unexcused absences (concept DIASF). A capture uses Cap1. Otherwise, and
    ''' only when PagoVigencia is "NO", it counts the worker's rows in gdtFALTAS. In any other case,
    ''' DIASF's Total keeps its previous value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim CantFaltasInjust As Integer = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim vFiltro As String
                            Dim FechaInicio As Date
                            Dim FechaFin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicio = mPERIODO.FechaCorteInicial
                                FechaFin = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicio = mPERIODO.FechaInicial
                                FechaFin = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                FechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Rows are matched on column cve146 against the trimmed worker key,
                            ' with single quotes doubled for the filter.
                            vFiltro = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                            CantFaltasInjust = gdtFALTAS.Select(vFiltro).Length
                            ' Payroll type "1" is capped at 6. For example, 8 rows give 6, while
                            ' any other payroll type keeps 8.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And CantFaltasInjust > 6 Then CantFaltasInjust = 6
                            .Item("DIASF").Cap1 = CantFaltasInjust
                            .Item("DIASF").Total = CantFaltasInjust
                        End If
                    End If
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes worked days (concept DVIG) net of vacation days and floored at 0. A capture, or any
    ''' non-zero Cap1, is used directly. Otherwise, when PagoConfianza is on, period-end runs for
    ''' worker types other than "SA" are capped at 15 days before DVAC is subtracted. DVAC must
    ''' already hold this run's vacation days.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0.0# Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    ' For example, a 16-day period with DiasTrabajados 16 and DVAC
                                    ' 2 gives 15 − 2 = 13. With DiasTrabajados 12 the cap does not
                                    ' apply, so it gives 12 − 2 = 10.
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15.0# Then
                                        .Item("DVIG").Total = 15.0# - .Item("DVAC").Total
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

                        ' The floor matters when vacation days exceed worked days, for example 3
                        ' worked and 5 on vacation.
                        If .Item("DVIG").Total < 0.0# Then
                            .Item("DVIG").Total = 0.0#
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of several types between the period's cut-off dates into DAUS, and then
    ''' subtracts them from DVIG, flooring at 0. DVIG must already be set, and each call takes its
    ''' count off DVIG again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim vMesAnterior As Integer
                        Dim vAnyoAnterior As Integer
                        ' The previous month wraps across the year. For example, a cut-off in
                        ' January of one year gives month 12 of the year before.
                        vMesAnterior = CInt(.FechaCorteFinal.Month.ToString) - 1
                        vAnyoAnterior = CInt(.FechaCorteFinal.Year.ToString)
                        If vMesAnterior <= 0 Then
                            vMesAnterior = 12
                            vAnyoAnterior = vAnyoAnterior - 1
                        End If

                        Dim vFechaIni As Date
                        ' Text such as "23/12/2023" becomes a Date through the current culture's
                        ' day-month order.
                        vFechaIni = "23/" & vMesAnterior & "/" & vAnyoAnterior

                        Dim vFechaFin As Date
                        vFechaFin = "22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                        Dim Dias As Integer
                        Dim vCriterio As String
                        Dim vAusentismos As DataTable

                        ' Each row of type F, I, O, P, R, S or PE between FechaCorteInicial and
                        ' FechaCorteFinal counts as one day. If no table comes back, the count
                        ' stays 0.
                        vAusentismos = mTRABAJADOR.GetAusentismos()
                        If Not vAusentismos Is Nothing Then
                            vCriterio = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            Dias = vAusentismos.Select(vCriterio).Length
                        End If

                        mCONCEPTOS("DAUS").Total = 0.0#
                        mCONCEPTOS("DAUS").Total = Dias
                        ' For example, DVIG 15 with 3 absences leaves 12. Twenty absences would
                        ' leave 0, not −5.
                        mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total
                        If mCONCEPTOS("DVIG").Total < 0.0# Then
                            mCONCEPTOS("DVIG").Total = 0.0#
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay (PERC − DEDU) to a whole amount. The rounding difference is booked in
    ''' concept REDO and added to DEDU, so PERC − DEDU still equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round rounds half to even. For example, 5000.37 − 1200.00 = 3800.37 becomes
                ' TOTA 3800, REDO 0.37 and DEDU 1200.37. A net of 3800.62 rounds up to 3801,
                ' giving REDO −0.38.
                Dim ParteEntera As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim ParteReclasificada As Double = .Item("TOTA").Total - ParteEntera
                ParteReclasificada = Math.Round(ParteReclasificada, 2)

                ' REDO is rounded to cents so that floating-point residue does not leave extra
                ' decimals in the deduction total.
                .Item("REDO").Total = ParteReclasificada
                .Item("TOTA").Total = ParteEntera
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Delegates the exemption split of the indemnity concepts to EXENTOS_INDEMNIZACION_G_. It is
    ''' called after concepts 32, 32A, 32B and 33 have their amounts.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs the whole settlement in a fixed order, and most later steps read totals written by
    ''' earlier ones. The counted days (absence types, then DVAC, DVIG, DNOM) come first. The
    ''' earning concepts follow, with indemnities and their exemptions, savings funds and vouchers.
    ''' After them come the perception and exempt totals and the taxable base, then deductions and
    ''' tax, the remaining deductions, the provisions, and finally the totals and cheque figures.
    ''' The "F" argument passed to several shared routines marks this as the settlement variant.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)
        Try


            ' Day counters run first because the earning concepts read DIASF, DINCAP, DAUS and
            ' related totals.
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

            ' DVAC is computed before DVIG, and DVIG before DNOM, because worked days subtract
            ' vacation days and later counts build on them.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Dim VACATOR As Boolean
            VACATOR = (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6")

            ' These base salary and deduction concepts run before the settlement-specific ones,
            ' which add onto PGR1 and may read their totals.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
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


            ' Overtime must run before any other step reads EX10, EX17 or EX18, since it fills
            ' those exemption buckets in sequence.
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
            ' p_19_PRIMA_DOMINICAL_FIN_ may leave early when the worker rests on Sunday or belongs
            ' to an excluded list, clearing concept 19's capture.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacations must come before vacation balance and premium, because they
            ' set DVAC and may seed concept 21, which decides the path p_21_PRIMA_VACACIONAL_FIN_
            ' takes.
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

            ' The year-end bonus exemption uses EX30's annual accumulation from mANUALES, so it
            ' accounts for bonus exemptions already granted this year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Indemnity, twenty-days-per-year, retirement bonus and seniority premium are all set
            ' before c_EXENTOS_INDEMNIZACION_ splits their exemptions.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Each base bonus routine runs before its settlement override. The override then reads
            ' or replaces the same concept and adds it to PGR1.
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after the 40B step and may overwrite 40B's
            ' Total with its own amount.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Concept 42 has to be computed before both savings-fund liquidations, since each adds
            ' 42's Total to its amount and to EX44.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The worker part resets EX44 and the company part adds to it, so this order must be
            ' kept.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Vouchers run before the complement, and long before d_53_VALES_DESPENSA_FIN copies
            ' 45's Total as a deduction.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Remaining configured perceptions are applied. After that, the adjustment,
            ' perception, exempt and taxable-base totals are built from everything written so far.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Balances and deductions, including loan liquidation when LiqPrestamos is True, are
            ' applied before the income-tax step so that they are present when it runs.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax step receives the settlement's AplicaPagoSubs flag. The two d_51x steps that
            ' follow run after it.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' The voucher deduction runs here, after p_45_ValesDespensa_FIN set concept 45 earlier
            ' in this sequence.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction runs only when the worker has positive worked days.
            ' d_66_SEGURO_VIVIENDA_FIN_ below uses the same gate and also needs concept 56 to be
            ' non-zero.
            If mCONCEPTOS("DVIG").Total > 0.0# Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The union deductions read DVIG, DPEND, DAUS and DNOM, which were settled by the day
            ' counters at the start.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0.0# Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Employer provisions are computed after all earnings and deductions.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions and deductions are summed again at the end, so the final totals include
            ' every deduction added after the first sum, before the cheque figures are produced.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
