' Computes the line items of an employee's settlement in CLS_LORVADEX_fin, a partial class over
' CLS_LORVADEX, by writing the Total, Exento, Gravado and Cap fields of concepts in a
' CLS_COLLECTION_CONCEPTOS keyed by code. Many steps share one pattern: when a concept is
' Capturado, its first nonzero Cap1, Cap2 or Cap3 becomes the amount; otherwise the amount is
' derived from the worker's daily wage, the CLS_FINIQUITO figures, saved balances in
' CLS_SALDOS_COLLECTION, or the monthly and annual accumulations in mANUALES. Several perceptions
' add their taxable share into the shared PGR1 item and their exempt share into an EX item, and
' the ISR steps read those later. ProcesarCalculoFiniquito runs the steps from this file and from
' the base class in a fixed order on the same collections.
Imports CR_CALC_NOM_TRAB.TablaTrabajador
Imports CR_CALC_NOM_TRAB
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.UTILERIAS

Partial Public Class CLS_LORVADEX_fin
    Inherits CLS_LORVADEX

    ''' <summary>
    ''' Works out overtime for concepts 10, 11, 17 and 18 and splits each one into exempt and
    ''' taxable parts. The Totals of 10, 11 and EX10 are zeroed first. 17, 18, EX17 and EX18 are not
    ''' reset, so a captured 17 or 18 row that has both Cap1 and Cap2 set, or neither, keeps its
    ''' earlier Total. One exemption ceiling is recomputed for each concept from UMA_Diario or
    ''' SalarioMinimoDf. 17 may only use what EX10 left of it, and 18 only what EX10 and EX17 left.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim xHorasDobles As Integer

                ' xHorasDobles is 1 when concept 10's Cap1 is below 9 and 2 otherwise. The same
                ' factor multiplies the ceiling for 10, 17 and 18. Example: Cap1 = 4 gives 1, so
                ' with SalarioMinimoDf 200 the ceiling is 200 × 5 × 1 = 1000.
                xHorasDobles = IIf(.Item("10").Cap1 < 9, 1, 2)

                Dim xExento As Double
                If .Item("10").Capturado Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 on its own is a count paid at twice the hourly rate, which is the
                        ' daily wage over 8. Example: SueldoDiario 400 and Cap1 4 give 400 / 8 × 2
                        ' × 4 = 400. Cap2 on its own is taken as a ready amount. With both or
                        ' neither set, the Total stays at the 0 written above.
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    xExento = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * xHorasDobles

                    ' A worker whose daily wage does not exceed SalarioMinimoDf gets the whole
                    ' amount exempt, whatever the ceiling. Nothing is added to PGR1 on this
                    ' branch.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the amount is exempt as long as that half
                        ' fits under the ceiling, and the other half is added to PGR1 as taxable.
                        ' Example: Total 400 with ceiling 1000: half is 200, so EX10 = 200, PGR1
                        ' grows by 200 and Gravado = 200.
                        If (.Item("10").Total / 2) <= xExento Then

                            .Item("EX10").Total = .Item("10").Total / 2

                            .Item("PGR1").Total += .Item("10").Total / 2

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        Else


                            ' When half the amount is more than the ceiling, the exempt part is
                            ' capped at the ceiling and everything above it is taxable. Example:
                            ' Total 3000 with ceiling 1000: EX10 = 1000, and both Gravado and the
                            ' increase to PGR1 are 2000.
                            .Item("EX10").Total = xExento
                            .Item("PGR1").Total += (.Item("10").Total - xExento)


                            .Item("10").Exento = xExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Concept 11 is paid at three times the hourly rate and is entirely taxable,
                    ' so its whole Total goes to PGR1. Only Cap1 is read. Example: SueldoDiario
                    ' 400 and Cap1 2 give 50 × 3 × 2 = 300.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, concept 17 multiplies the full daily wage, not the
                        ' hourly rate, by 2 and by Cap1. Example: SueldoDiario 400 and Cap1 1 give
                        ' 800.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    xExento = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * xHorasDobles

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The test counts EX10 against the same ceiling, so half of 17 is exempt
                        ' only if that half plus what 10 already used still fits. Example: ceiling
                        ' 1000, EX10 600, Total of 17 equal to 1000: 500 + 600 is more than 1000,
                        ' so EX17 = 1000 − 600 = 400 and 600 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= xExento Then

                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            .Item("EX17").Total = xExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = xExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    xExento = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * xHorasDobles

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 draws only on what EX10 and EX17 left. Here Math.Max floors
                        ' the remainder at 0, so if 10 and 17 already used the whole ceiling, all
                        ' of 18 is taxable. Example: ceiling 1000, EX10 600, EX17 400: EX18 = 0
                        ' and the full Total goes to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= xExento Then

                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            .Item("EX18").Total = System.Math.Max(0.0, xExento - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = .Item("EX18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Keeps EX18 at no less than 0 whichever branch set it.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium, concept 19, and its exempt part EX19. Nothing happens when Cap1
    ''' and Cap2 are both 0 and the row is not Capturado. Cap2, when set, takes precedence over Cap1
    ''' and skips the exclusion checks that the Cap1 path applies.
    ''' </summary>
    Public Overrides Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado = True Then
                    GoTo Salir
                End If


                Dim xDomingos As Double

                If .Item("19").Cap2 <> 0 Then

                    ' The amount is Sundays × daily wage × the PrimaDominical factor. It is exempt
                    ' up to one UMA_Diario or SalarioMinimoDf for each Sunday. Example: Cap2 2,
                    ' SueldoDiario 500 and factor 0.25 give a Total of 250; with a limit of 200
                    ' per Sunday the cap is 400, so all 250 is exempt.
                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    xDomingos = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Only the part above the cap for the Sundays counted is taxable. Example:
                    ' Total 1000 against a cap of 400 gives Exento 400 and Gravado 600.
                    If .Item("19").Total > xDomingos * .Item("19").Cap2 Then
                        .Item("EX19").Total = xDomingos * .Item("19").Cap2
                        .Item("19").Exento = xDomingos * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                ElseIf .Item("19").Cap1 <> 0 Then
                    ' The exclusions use InStr, a substring search. A worker's type, department or
                    ' position is therefore excluded whenever its trimmed code appears anywhere
                    ' inside the parameter text, even as part of a longer code. An excluded
                    ' worker, or one whose Descanso1 or Descanso2 is DOMINGO, has Capturado
                    ' cleared and leaves with the Total unchanged.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : GoTo Salir
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : GoTo Salir
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : GoTo Salir
                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo Salir

                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    xDomingos = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If .Item("19").Total > xDomingos * .Item("19").Cap1 Then
                        .Item("EX19").Total = xDomingos * .Item("19").Cap1
                        .Item("19").Exento = xDomingos * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
Salir:
    End Function

    ''' <summary>
    ''' Vacation pay, concept 20. Cap1 is a day count paid at the daily wage and is also copied into
    ''' DVAC.Cap1; Cap2 or Cap3 is a ready amount. The whole amount is taxable.
    ''' </summary>
    Public Overrides Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1

                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    Else
                        .Item("20").Total = 0
                    End If

                End If
                ' This runs even when 20 is not Capturado, so any Total the row already holds is
                ' added to PGR1 and marked fully taxable.
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay, concept 20A. A captured row reads Cap1 as an amount and Cap2 as
    ''' days, the reverse of concept 20. Otherwise days accrue from the worker's last anniversary up
    ''' to FechaBaja, and Cap1 receives the fractional days earned. In both cases the whole amount
    ''' is taxable and added to PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            If xCONCEPTOS.Item("20A").Capturado Then
                If (xCONCEPTOS.Item("20A").Cap1 <> 0) Then
                    xCONCEPTOS.Item("20A").Total = xCONCEPTOS.Item("20A").Cap1
                ElseIf (xCONCEPTOS.Item("20A").Cap2 <> 0) Then
                    xCONCEPTOS.Item("20A").Total = xCONCEPTOS.Item("20A").Cap2 * xTRABAJADOR.SueldoDiario
                Else
                    xCONCEPTOS.Item("20A").Total = 0
                End If

                xCONCEPTOS.Item("PGR1").Total += xCONCEPTOS.Item("20A").Total
                xCONCEPTOS.Item("20A").Exento = 0
                xCONCEPTOS.Item("20A").Gravado = xCONCEPTOS.Item("20A").Total - xCONCEPTOS.Item("20A").Exento

            Else
                ' The anniversary comes from fnUltimoAniversario applied to the settlement's
                ' FechaIngreso. If the leaving date falls before it, one year is subtracted; only
                ' one step back is ever taken.
                Dim xFechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                If xTRABAJADOR.FechaBaja < xFechaAniversario Then xFechaAniversario = DateAdd(DateInterval.Year, -1, xFechaAniversario)

                ' Both ends of the span count, hence the + 1. Example: anniversary 1 March and
                ' FechaBaja 31 May give 91 + 1 = 92 days. PrestacionVacaciones 12 then gives 12 /
                ' 365 × 92 ≈ 3.0247 days, which at SueldoDiario 300 is about 907.40.
                Dim pDays As Integer = DateDiff(DateInterval.Day, xFechaAniversario, xTRABAJADOR.FechaBaja) + 1
                Dim xVACACIONES_PROP As Double = xTRABAJADOR.PrestacionVacaciones / 365 * pDays
                Dim xImporteVacaciones As Double = xVACACIONES_PROP * xTRABAJADOR.SueldoDiario
                Dim xImporteOtrosConceptos As Double = xCONCEPTOS.Item("20A").Total
                Dim xPrimaVacacional As Double = xTRABAJADOR.PrestacionPrimaVacacional / 100


                xCONCEPTOS.Item("20A").Cap1 = xVACACIONES_PROP
                xCONCEPTOS.Item("20A").Total = xImporteVacaciones
                xCONCEPTOS.Item("PGR1").Total += xImporteVacaciones
                xCONCEPTOS.Item("20A").Exento = 0
                xCONCEPTOS.Item("20A").Gravado = xCONCEPTOS.Item("20A").Total - xCONCEPTOS.Item("20A").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the remaining vacation balance, concept 20B, at the daily wage. A captured Cap1 is the
    ''' balance. Otherwise, when PagaVac is exactly SI, the first row for the worker in
    ''' gdtVACACIONESSALDOS supplies SALDO, PRESTACION and DURACION. The result is fully taxable
    ''' and, unlike 20 and 20A, is not added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xFINIQUITO As CLS_FINIQUITO = mFINIQUITO
            Dim mRows() As DataRow
            ' These locals are Integer, so a fractional captured balance or table value is rounded
            ' to a whole number before it is paid.
            Dim xSaldo As Integer = 0
            Dim xPrestacion As Integer = 0
            Dim xDuracion As Integer = 0

            If xCONCEPTOS.Item("20B").Capturado Then

                xSaldo = xCONCEPTOS.Item("20B").Cap1

            ElseIf xFINIQUITO.PagaVac = "SI" Then
                ' Single quotes in the key are doubled so that the string literal in the Select
                ' filter stays intact.
                mRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(xFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                If mRows.Length > 0 Then
                    xSaldo = mRows(0).Item("SALDO")
                    xPrestacion = mRows(0).Item("PRESTACION")
                    xDuracion = mRows(0).Item("DURACION")

                    xCONCEPTOS.Item("20B").Cap1 = xSaldo
                    xCONCEPTOS.Item("20B").Cap2 = xPrestacion
                    xCONCEPTOS.Item("20B").Cap3 = xDuracion
                End If
            End If

            ' The locals are written back unconditionally. With a captured balance, Cap2 and Cap3
            ' become 0. With no matching row, or with PagaVac not SI, all three Caps and the Total
            ' become 0. Example: a balance of 6 at SueldoDiario 350 gives 2100.
            xCONCEPTOS.Item("20B").Cap1 = xSaldo
            xCONCEPTOS.Item("20B").Cap2 = xPrestacion
            xCONCEPTOS.Item("20B").Cap3 = xDuracion
            xCONCEPTOS.Item("20B").Total = xSaldo * xTRABAJADOR.SueldoDiario
            xCONCEPTOS.Item("20B").Exento = 0
            xCONCEPTOS.Item("20B").Gravado = xCONCEPTOS.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 30. A captured row takes Cap1 or Cap2 as the amount. Otherwise days are counted from
    ''' 1 January of the leaving year, or from FechaIngreso if that is later, through FechaBaja
    ''' inclusive. Absences and incapacities are subtracted, and each remaining day earns
    ''' PrestacionAguinaldo / 365 days of pay. The exempt part is then capped by an annual
    ''' allowance, net of what EX30 has already accumulated.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The year runs from 1 January of the leaving year. Day and month are both
                    ' 01, so the parse does not depend on date order.
                    Dim xFECHaINICIO As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= xFECHaINICIO Then xFECHaINICIO = mFINIQUITO.FechaIngreso

                    Dim xTOTAL_Faltas As Integer = 0
                    Dim xTOTAL_Incapacidades As Integer = 0

                    'Obtiene FALTAS
                    Dim objMyTabla As DataTable
                    Dim objMyFilter As String

                    objMyTabla = mTRABAJADOR.GetAusentismos()
                    If Not objMyTabla Is Nothing Then
                        ' Absences are the rows of GetAusentismos dated inside the span with
                        ' tipo_ausentismo F, P, X or S. The dates go in as #MM/dd/yyyy# literals,
                        ' which DataTable expressions read month first whatever the culture.
                        objMyFilter = "(fecha_ausentismo>=#" & Format(xFECHaINICIO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        xTOTAL_Faltas = objMyTabla.Select(objMyFilter).Length
                    End If

                    'Obtienen INCAPACIDADES
                    If Not gdtINCAPACIDADES Is Nothing Then
                        'Encontrar Incapacidades
                        objMyFilter = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(xFECHaINICIO, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        ' Incapacities are the rows of the shared gdtINCAPACIDADES for this
                        ' worker's Clave, with the span written into the filter as dd/MM/yyyy
                        ' text. Each matching row lowers the day count by one.
                        xTOTAL_Incapacidades = gdtINCAPACIDADES.Select(objMyFilter).Length
                    End If

                    Dim xCantidad As Integer
                    Dim xConcepto As Double
                    Dim xSubTotal As Double
                    Dim pDays As Integer

                    ' Example: hired before the year, FechaBaja on 30 June of a non-leap year, 3
                    ' absences: 180 + 1 − 3 = 178 days. PrestacionAguinaldo 15 gives 15 / 365 ×
                    ' 178 ≈ 7.315 days in Cap1, and SueldoDiario 400 makes the Total ≈ 2926.03.
                    pDays = DateDiff(DateInterval.Day, xFECHaINICIO, mFINIQUITO.FechaBaja) + 1 - (xTOTAL_Faltas + xTOTAL_Incapacidades)

                    xConcepto = mTRABAJADOR.PrestacionAguinaldo / 365
                    xCantidad = pDays
                    xSubTotal = xConcepto * xCantidad * mTRABAJADOR.SueldoDiario

                    .Item("30").Cap1 = xConcepto * xCantidad
                    .Item("30").Total = xSubTotal

                End If
                Dim xMontoAnual As Double
                ' The allowance is 30 days of UMA_Diario or SalarioMinimoDf, less the year's
                ' accumulated EX30, floored at 0. Example: 200 × 30 = 6000 with 1000 accumulated
                ' leaves 5000, so a Total of 2926.03 is fully exempt, while a Total of 7000 would
                ' give Exento 5000 and Gravado 2000.
                xMontoAnual = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                xMontoAnual -= mANUALES.Item("EX30").AcumuladoAnual
                xMontoAnual = IIf(xMontoAnual <= 0, 0, xMontoAnual)

                If .Item("30").Total > xMontoAnual And xMontoAnual > 0 Then
                    .Item("EX30").Total = xMontoAnual
                    .Item("30").Exento = xMontoAnual
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= xMontoAnual And xMontoAnual > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf xMontoAnual = 0 Then
                    ' With no allowance left, the whole Total is taxable. Concept 30 is not added
                    ' to PGR1 anywhere in this method.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32. When captured, Cap1 is days at the daily wage and Cap2 is an amount. Otherwise
    ''' the CLS_FINIQUITO figures are tried in the order amount, months, days. An amount is turned
    ''' back into days for Cap1 by dividing by SueldoDiario, and each month counts as 30 days. When
    ''' none of them is set, Total and Cap1 keep their earlier values. Example: IndemnizacionMeses 3
    ''' at SueldoDiario 400 gives Cap1 90 and Total 36000.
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
                        'Indemnizacion= gratificacion
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        'Indemnizacion= gratificacion
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        'Indemnizacion= gratificacion
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32A uses the same order of precedence as concept 32, applied to the AntiguedadMonto,
    ''' AntiguedadMeses and AntiguedadDias fields. Neither 32 nor 32A sets Exento or Gravado.
    ''' Example: AntiguedadMonto 12000 at SueldoDiario 400 gives Cap1 30 and Total 12000.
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
                        .Item("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 33 caps the daily base at twice UMA_Diario when AplicaUma is SI, or twice
    ''' SalarioMinimoDf otherwise. The worker's own wage is used only when it is at or below that
    ''' cap.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim xUmaSm As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (xUmaSm * 2) Then
                        ' A captured Cap1 is a number of days paid at the capped base. Example:
                        ' UMA_Diario 100 gives a cap of 200; SueldoDiario 500 exceeds it, so Cap1
                        ' 12 pays 12 × 200 = 2400.
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (xUmaSm * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (xUmaSm * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' When not captured, the base is multiplied by the settlement's
                    ' PrimaAntiguedad, which is also stored in Cap1, and by the worker's
                    ' Antiguedad. Example: base 200, PrimaAntiguedad 12 and Antiguedad 5 give a
                    ' Total of 12000.
                    mCONCEPTOS.Item("33").Total = (xUmaSm * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 44 as fully exempt. When captured, the first nonzero Cap is used. Otherwise
    ''' the amount is the balance of saldo 54, when mSALDOS has it, plus this period's concept 42
    ''' Total. EX44 is assigned here, replacing any earlier value.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' If saldo 54 is absent, .Total and .Exento keep whatever they held, and
                    ' concept 42 is added on top of that.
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
    ''' Concept 44A mirrors 44 using saldo 54A, and concept 42's Total is added here as well. The
    ''' exempt amount is added into EX44 instead of replacing it. Example: EX44 800 from concept 44,
    ''' saldo 54A 500 and concept 42 at 100 give a 44A Total of 600 and EX44 of 1400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If Not mSALDOS.Item("54A") Is Nothing Then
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
    ''' Computes vouchers, concept 45, and its exempt part, which is also written to EX49 and EXEN.
    ''' The monthly exemption limit is 30 days of UMA_Diario or SalarioMinimoDf, rounded to whole
    ''' units. The days used for proration are DVIG + DVAC + DPEND.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim xDias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim xImporteTotal As Double = CDbl(IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                xImporteTotal = System.Math.Round(xImporteTotal, 0)

                Dim xImporteVales As Double
                Dim xValesDesp As Double
                Dim xTIMBRADO As Double
                Dim xDiasMes As Double

                If .Item("45").Capturado Then
                    xImporteVales = .Item("45").Cap1
                Else
                    ' The voucher rate is ValesDespensaSc when CategoriaFactor is S and
                    ' ValesDespensaCc otherwise. Position 0101 gets 100. Type CA prorates a fixed
                    ' 1150 over the days of the month in which the period starts. Others prorate
                    ' the rate unless it is 0, in which case the amount stays 0. Example: rate
                    ' 1000, 15 days, 31-day month: 1000 / 31 × 15 ≈ 483.87.
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        xValesDesp = gPARAMS02.ValesDespensaSc
                    Else
                        xValesDesp = gPARAMS02.ValesDespensaCc
                    End If

                    If mTRABAJADOR.ClavePuesto.Trim = "0101" Then
                        xImporteVales = 100

                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CA" Then    'OBREROS
                        xDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        xImporteVales = 1150 / xDiasMes * xDias

                    ElseIf Not xValesDesp = 0 Then
                        xDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        xImporteVales = xValesDesp / xDiasMes * xDias

                    End If
                End If

                ' Rounds to whole units, captured amounts included. A fraction above 0.5 rounds
                ' up; exactly 0.5 or less rounds down. Example: 483.87 becomes 484 and 483.5
                ' becomes 483. Decimal.Truncate converts the Double to Decimal for this.
                If xImporteVales - Decimal.Truncate(xImporteVales) > 0.5 Then
                    xImporteVales = Decimal.Truncate(xImporteVales) + 1
                Else
                    xImporteVales = Decimal.Truncate(xImporteVales)
                End If

                .Item("45").Total = xImporteVales

                ' The whole amount is exempt while it and the month's accumulated vouchers
                ' stay within the limit. Otherwise the exempt part is what remains of
                ' xImporteTotal after the month's accumulated vouchers, never below 0.
                xTIMBRADO = IIf(.Item("45").Total + mAnuales.Item("45").AcumuladoMensual <= xImporteTotal, .Item("45").Total, System.Math.Max(0.0, xImporteTotal - mAnuales.Item("45").AcumuladoMensual))

                ' Example: limit 6000, accumulated vouchers for the month 5800, vouchers 484.
                ' Since 6284 exceeds 6000, 200 is exempt and 284 is taxable.
                .Item("EX49").Total = xTIMBRADO
                .Item("EXEN").Total = .Item("EX49").Total
                ' PGR1 is assigned the taxable part rather than added to, so this replaces
                ' whatever earlier perception steps put into PGR1.
                .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total

                .Item("45").Exento = xTIMBRADO
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 70: a captured Cap1 is the amount. The Total is then added to PGR1 and marked fully
    ''' taxable, whether or not it was captured.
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
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ProcesarCalculoFiniquito takes the tax through this method. It passes the settlement's
    ''' AplicaPagoSubs flag on to CalculaISRFiniquitoIncisoC and reports any error that comes back.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly ISR and subsidy for the period, in concepts IMP1, CRED, 51 and 51A. If any of the
    ''' four is Capturado, each takes its first nonzero Cap; 51 and 51A fall back to 0, while IMP1
    ''' and CRED keep their earlier Total. Otherwise the month's taxable income is looked up in two
    ''' tables, amounts already recorded in earlier periods of the month are subtracted, and
    ''' month-end rules handle a negative tax.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim xPERIODO As CLS_PERIODO = mPERIODO
        Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Try


            If xCONCEPTOS.Item("51").Capturado Or xCONCEPTOS.Item("51A").Capturado Or xCONCEPTOS.Item("IMP1").Capturado Or xCONCEPTOS.Item("CRED").Capturado Then
                If xCONCEPTOS.Item("51").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap1
                ElseIf xCONCEPTOS.Item("51").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap2
                ElseIf xCONCEPTOS.Item("51").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap3
                Else
                    xCONCEPTOS.Item("51").Total = 0
                End If

                If xCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap1
                ElseIf xCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap2
                ElseIf xCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap3
                Else
                    xCONCEPTOS.Item("51A").Total = 0
                End If

                If xCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap1
                ElseIf xCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap2
                ElseIf xCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap3
                End If

                If xCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    xCONCEPTOS.Item("IMP1").Total = xCONCEPTOS.Item("IMP1").Cap1
                ElseIf xCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    xCONCEPTOS.Item("IMP1").Total = xCONCEPTOS.Item("IMP1").Cap2
                ElseIf xCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    xCONCEPTOS.Item("IMP1").Total = xCONCEPTOS.Item("IMP1").Cap3
                End If
            Else

                Dim xDiasMes_ As Integer
                Dim xIngresoDiario As Double
                Dim xImporteISR As Double
                Dim xCreditoSUBS As Double

                Dim xDias As Double
                Dim xAcumMensualDias As Double


                xDias = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DVAC").Total + xCONCEPTOS.Item("DPEND").Total
                xAcumMensualDias = xANUALES.Item("DVIG").AcumuladoMensual
                xAcumMensualDias += xANUALES.Item("DPEND").AcumuladoMensual
                xAcumMensualDias += xANUALES.Item("DVAC").AcumuladoMensual


                ' xIngresoDiario holds the month's taxable income so far. In the first period of
                ' the month it is this period's PGR1 alone; after that, the month's accumulated
                ' PGR1 is added.
                If xPERIODO.IsMesInicio Then
                    xIngresoDiario = xCONCEPTOS.Item("PGR1").Total
                Else
                    xIngresoDiario = xCONCEPTOS.Item("PGR1").Total + xANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' A captured PGR1 replaces its Total and is turned into a monthly figure by
                ' dividing by the period's days and multiplying by 30.4166. Example: 6000 over 15
                ' days gives 400 × 30.4166 ≈ 12166.64.
                If xCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap1
                    xIngresoDiario = (xCONCEPTOS.Item("PGR1").Total / xDias) * 30.4166

                ElseIf xCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap2
                    xIngresoDiario = (xCONCEPTOS.Item("PGR1").Total / xDias) * 30.4166

                ElseIf xCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap3
                    xIngresoDiario = (xCONCEPTOS.Item("PGR1").Total / xDias) * 30.4166

                End If

                Dim xISPT113 As CLS_TABLAS_IMPUESTOS
                Dim xSUBS115 As CLS_TABLAS_IMPUESTOS


                ' Both lookups use the same monthly income. Table 113 supplies the tax row and
                ' table 115 the subsidy row.
                xISPT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(xIngresoDiario)
                xSUBS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(xIngresoDiario)


                Dim xPorcentaje113 As Double
                Dim xCuotaFija113 As Double
                Dim xLimiteInferior113 As Double

                xLimiteInferior113 = xISPT113.LimiteInferior
                xCuotaFija113 = xISPT113.CuotaFija
                xPorcentaje113 = xISPT113.Excedente / 100


                ' Tax = (income − LimiteInferior) × Excedente percent + CuotaFija. Example: income
                ' 10000 on a row with lower limit 7000, Excedente 10.88 and fixed fee 500 gives
                ' 3000 × 0.1088 + 500 = 826.40.
                xImporteISR = (xIngresoDiario - xLimiteInferior113) * xPorcentaje113 + xCuotaFija113

                If xPERIODO.IsMesInicio Then
                    xCONCEPTOS.Item("IMP1").Total = xImporteISR
                Else
                    ' After the first period of the month, the tax and subsidy already recorded
                    ' this month are subtracted, so only the difference is charged now. Example:
                    ' 826.40 computed with 400 accumulated gives IMP1 = 426.40.
                    xCONCEPTOS.Item("IMP1").Total = xImporteISR - xANUALES.Item("IMP1").AcumuladoMensual
                End If

                xCreditoSUBS = xSUBS115.CuotaFija
                If xPERIODO.IsMesInicio Then
                    xCONCEPTOS.Item("CRED").Total = xCreditoSUBS
                Else
                    xCONCEPTOS.Item("CRED").Total = xCreditoSUBS - xANUALES.Item("CRED").AcumuladoMensual
                End If


                Dim xDIFERENCIA As Double
                xDIFERENCIA = xCONCEPTOS.Item("IMP1").Total - xCONCEPTOS.Item("CRED").Total

                ' A positive net goes to concept 51. Otherwise nothing is withheld and CRED is cut
                ' down to IMP1. Example: IMP1 300 and CRED 450 give 51 = 0 and CRED = 300.
                If xDIFERENCIA > 0 Then
                    xCONCEPTOS.Item("51").Total = xDIFERENCIA
                    xCONCEPTOS.Item("51A").Total = 0
                Else
                    xCONCEPTOS.Item("51").Total = 0
                    xCONCEPTOS.Item("51A").Total = 0

                    xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("IMP1").Total
                End If

                If xPERIODO.IsMesFin Then

                    xDiasMes_ = Date.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

                    Dim xDiasMensual As Double = 0


                    ' xDiasMensual is the number of paid days in the month. It adds DVIG, SEPD,
                    ' DPEND and DVAC for this period and for the month's accumulations, then
                    ' subtracts DAUS and DINCAP, with DINCAP taken as a positive count whatever
                    ' its sign.
                    xDiasMensual += xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("DVAC").Total
                    xDiasMensual -= (xCONCEPTOS.Item("DAUS").Total + IIf(xCONCEPTOS.Item("DINCAP").Total < 0, xCONCEPTOS.Item("DINCAP").Total * -1, xCONCEPTOS.Item("DINCAP").Total))

                    xDiasMensual += xANUALES.Item("DVIG").AcumuladoMensual + xANUALES.Item("SEPD").AcumuladoMensual + xANUALES.Item("DPEND").AcumuladoMensual + xANUALES.Item("DVAC").AcumuladoMensual
                    xDiasMensual -= (xANUALES.Item("DAUS").AcumuladoMensual + IIf(xANUALES.Item("DINCAP").AcumuladoMensual < 0, xANUALES.Item("DINCAP").AcumuladoMensual * -1, xANUALES.Item("DINCAP").AcumuladoMensual))

                    ' At month end, a negative IMP1 is refunded through concept 800 when the
                    ' worker has Aplica_Dev_ISR set. 51A then receives CRED prorated to the paid
                    ' days, with its sign flipped. Example: CRED −310 in a 31-day month with 30
                    ' paid days gives 51A = 300. When PERC is not positive, the tax, the credit
                    ' and the refund are cleared.
                    If xTRABAJADOR.Aplica_Dev_ISR = True And xCONCEPTOS.Item("IMP1").Total < 0 Then
                        xCONCEPTOS.Item("800").Total = xCONCEPTOS.Item("IMP1").Total * -1
                        xCONCEPTOS.Item("51").Total = 0
                        xCONCEPTOS.Item("51A").Total = (xCONCEPTOS.Item("CRED").Total / xDiasMes_) * xDiasMensual * -1
                        If xCONCEPTOS.Item("PERC").Total <= 0 Then
                            xCONCEPTOS.Item("IMP1").Total = 0
                            xCONCEPTOS.Item("CRED").Total = 0
                            xCONCEPTOS.Item("800").Total = 0
                        End If
                    ElseIf xTRABAJADOR.Aplica_Dev_ISR = False And xCONCEPTOS.Item("IMP1").Total < 0 Then
                        ' When refunds do not apply, a negative tax clears all four figures.
                        xCONCEPTOS.Item("IMP1").Total = 0
                        xCONCEPTOS.Item("CRED").Total = 0
                        xCONCEPTOS.Item("51").Total = 0
                        xCONCEPTOS.Item("51A").Total = 0
                    End If


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra ISR on concepts 30 and 21 by a marginal-rate method, stored in 51B. The base is a
    ''' month's pay, SueldoDiario × the days of the month in which the period starts, and its tax on
    ''' PRIMAVACImpuesto is the reference. For each concept whose Reglamento is 86, the taxable part
    ''' is spread into a monthly share and taxed together with the base. The extra tax divided by
    ''' the share gives a rate, which is applied to the whole taxable part. A captured 51B overrides
    ''' the sum.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xImporteGravable As Double
        Dim xPrimaVacacional As Double
        Dim xGratificacion As Double
        Dim xGravadoAguinaldo As Double
        Dim xImporteISR As Double
        Dim xRegla3 As Double
        Dim xVacaciones As Double
        Dim xGravBase2 As Double
        Dim xGravadoPrimaVac As Double
        Dim xRegla4 As Double
        Dim xGravBase3 As Double
        Dim xDiasDelMes As Integer

        Dim PRIMAVACImpuesto As New CLS_IMPUESTOS
        Dim GRATIFICACIONImpuesto As New CLS_IMPUESTOS
        Dim VACACIONESImpuesto As New CLS_IMPUESTOS

        Try

            xCONCEPTOS = mCONCEPTOS
            xDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            xImporteGravable = mTRABAJADOR.SueldoDiario * xDiasDelMes


            'Regla 1 BASE
            PRIMAVACImpuesto.CalculoReglamento113_(xImporteGravable)


            With xCONCEPTOS
                If .Item("30").Reglamento = 86 Then 'AGUINALDO
                    xGravadoAguinaldo = .Item("30").Total - .Item("EX30").Total
                    ' Example: SueldoDiario 300 in a 30-day month gives a base of 9000, and a
                    ' taxable 3650 gives a share of 3650 / 365 × 30.4 = 304. If the tax on 9304
                    ' exceeds the tax on 9000 by 30.4, the rate is 0.1 and the ISR is 365.
                    xGratificacion = xGravadoAguinaldo / 365 * 30.4
                    xGravBase2 = xImporteGravable + xGratificacion
                    GRATIFICACIONImpuesto.CalculoReglamento113_(xGravBase2)

                    xRegla3 = GRATIFICACIONImpuesto.ISPT - PRIMAVACImpuesto.ISPT

                    ' A zero share would mean dividing by zero, so that case yields 0.
                    If xGratificacion <> 0 Then
                        xRegla4 = xRegla3 / xGratificacion
                        xImporteISR = xGravadoAguinaldo * xRegla4
                    Else
                        xImporteISR = 0
                    End If
                Else
                    xImporteISR = 0
                End If

                If .Item("21").Reglamento = 86 Then 'PRIMA VACACIONAL
                    ' The vacation premium follows the same steps with 21 and EX21. xRegla3 and
                    ' xRegla4 are reused, and each branch sets them before reading them.
                    xGravadoPrimaVac = .Item("21").Total - .Item("EX21").Total
                    xVacaciones = xGravadoPrimaVac / 365 * 30.4
                    xGravBase3 = xImporteGravable + xVacaciones
                    VACACIONESImpuesto.CalculoReglamento113_(xGravBase3)

                    xRegla3 = VACACIONESImpuesto.ISPT - PRIMAVACImpuesto.ISPT

                    If xVacaciones <> 0 Then
                        xRegla4 = xRegla3 / xVacaciones
                        xPrimaVacacional = xGravadoPrimaVac * xRegla4
                    Else
                        xPrimaVacacional = 0
                    End If
                Else
                    xPrimaVacacional = 0
                End If


                .Item("51B").Total = xImporteISR + xPrimaVacacional


                If .Item("51B").Capturado Then
                    If .Item("51B").Cap1 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    ElseIf .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    ElseIf .Item("51B").Cap3 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap3
                    Else
                        .Item("51B").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.d_51x_REGLAMENTO_142_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 51C: captured Cap values win. Otherwise the tax on a month's pay gives an average
    ''' rate, ISPT over the base, which is applied to PGR3's Total and floored at 0. When the base
    ''' or its tax is not positive, 51C keeps its earlier Total. Example: a base of 9000 with tax
    ''' 600 gives about 0.0667, so PGR3 1500 yields 100.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xDiasDelMes As Integer
        Dim xImporteGravable As Double
        Dim xFactor As Double = 0
        Dim xImporteISR As Double
        Dim xISPTrepartoMensual As New CLS_IMPUESTOS

        Try

            xCONCEPTOS = mCONCEPTOS


            If xCONCEPTOS.Item("51C").Capturado Then
                If xCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51C").Total = xCONCEPTOS.Item("51C").Cap1
                ElseIf xCONCEPTOS.Item("51C").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51C").Total = xCONCEPTOS.Item("51C").Cap2
                ElseIf xCONCEPTOS.Item("51C").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51C").Total = xCONCEPTOS.Item("51C").Cap3
                Else
                    xCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                xDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                xImporteGravable = mTRABAJADOR.SueldoDiario * xDiasDelMes

                If xImporteGravable > 0 Then
                    xISPTrepartoMensual.CalculoReglamento113_(xImporteGravable)
                    If xISPTrepartoMensual.ISPT > 0 Then
                        xFactor = xISPTrepartoMensual.ISPT / xImporteGravable
                        xImporteISR = xCONCEPTOS.Item("PGR3").Total * xFactor

                        If xImporteISR < 0 Then xImporteISR = 0
                        xCONCEPTOS.Item("51C").Total = xImporteISR
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured 54B is set, to Cap1 or to 0. An uncaptured row is left as it is.
    ''' </summary>
    Public Overrides Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54B").Capturado Then
                    If Not .Item("54B").Cap1 = 0 Then
                        .Item("54B").Total = .Item("54B").Cap1
                    Else
                        .Item("54B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 58 is changed: to Cap1 when nonzero, otherwise to 0. Cap2 and Cap3 are not
    ''' read.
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
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 60 takes its first nonzero Cap, or 0. An uncaptured row is left as it is.
    ''' </summary>
    Public Overrides Function d_60_CUOTA_POR_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    Else
                        .Item("60").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60_CUOTA_POR_DEFUNCION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 65C does not check Capturado. Every branch sets its Total to the first nonzero Cap or to 0,
    ''' so after each run the Total reflects only the Cap fields.
    ''' </summary>
    Public Overrides Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                ElseIf .Item("65C").Cap1 = 0 Then
                    .Item("65C").Total = 0
                Else
                    .Item("65C").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is used whenever it is nonzero or the row is Capturado, even if Cap1 is then 0 and Cap2
    ''' or Cap3 hold values. Without any Cap, the amount is twice the year's accumulated 54, less
    ''' the year's accumulated 71, plus twice this period's 54, and EX44 is set to it. Example: 3000
    ''' × 2 − 1000 + 500 × 2 = 6000.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    Dim DEDUC54Acumulada As CLS_CONCEPTO = mACUMULADOS.Item("54")
                    Dim DEDUC71Acumulada As CLS_CONCEPTO = mACUMULADOS.Item("71")

                    .Item("71").Total = 0
                    .Item("71").Total = DEDUC54Acumulada.AcumuladoAnual * 2 - DEDUC71Acumulada.AcumuladoAnual

                    .Item("71").Total += .Item("54").Total * 2
                    mCONCEPTOS.Item("EX44").Total = .Item("71").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVAC takes its first nonzero Cap, or 0. Otherwise its Total is not changed here.
    ''' </summary>
    Public Overrides Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    ElseIf .Item("DVAC").Cap2 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap2
                    ElseIf .Item("DVAC").Cap3 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap3
                    Else
                        .Item("DVAC").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked, DVIG. A captured row or a nonzero Cap1 takes the first nonzero Cap. Otherwise
    ''' DVIG is DiasTrabajados less DVAC's Total, so c_DVAC_DIAS_VACACIONES_ must run first.
    ''' </summary>
    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim xPERIODO As CLS_PERIODO = mPERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            If xCONCEPTOS.Item("DVIG").Capturado Or xCONCEPTOS.Item("DVIG").Cap1 <> 0 Then
                If xCONCEPTOS.Item("DVIG").Cap1 <> 0 Then
                    xCONCEPTOS.Item("DVIG").Total = xCONCEPTOS.Item("DVIG").Cap1
                ElseIf xCONCEPTOS.Item("DVIG").Cap2 <> 0 Then
                    xCONCEPTOS.Item("DVIG").Total = xCONCEPTOS.Item("DVIG").Cap2
                ElseIf xCONCEPTOS.Item("DVIG").Cap3 <> 0 Then
                    xCONCEPTOS.Item("DVIG").Total = xCONCEPTOS.Item("DVIG").Cap3
                ElseIf xCONCEPTOS.Item("DVIG").Cap1 = 0 Then
                    xCONCEPTOS.Item("DVIG").Total = 0
                Else
                    xCONCEPTOS.Item("DVIG").Total = 0
                End If
            Else
                xCONCEPTOS.Item("DVIG").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS.Item("DVAC").Total
                ' Some days are added for a worker who had no perceptions in the previous period
                ' and whose last movement was A or R, dated within that period. The added days run
                ' from that movement to the start of this period. Example: a movement on the 10th
                ' and a period starting on the 16th add 6 days.
                If xTRABAJADOR.PercPeriodoAnt = 0 And (xTRABAJADOR.UltimoMovimiento = "A" Or xTRABAJADOR.UltimoMovimiento = "R") _
                    AndAlso (xTRABAJADOR.FechaUltimoMov >= xTRABAJADOR.FechaInicialPeriodoAnt And xTRABAJADOR.FechaUltimoMov <= xTRABAJADOR.FechaFinalPeriodoAnt) Then
                    xCONCEPTOS.Item("DVIG").Total += DateDiff(DateInterval.DayOfYear, xTRABAJADOR.FechaUltimoMov, xPERIODO.FechaInicial)

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured row or a nonzero Cap1 takes the first nonzero Cap. Otherwise DAUS is the worker's
    ''' DiasAusentismo.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAUS").Capturado Or .Item("DAUS").Cap1 <> 0 Then
                    If .Item("DAUS").Cap1 <> 0 Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    ElseIf .Item("DAUS").Cap2 <> 0 Then
                        .Item("DAUS").Total = .Item("DAUS").Cap2
                    ElseIf .Item("DAUS").Cap3 <> 0 Then
                        .Item("DAUS").Total = .Item("DAUS").Cap3
                    ElseIf .Item("DAUS").Cap1 = 0 Then
                        .Item("DAUS").Total = 0
                    Else
                        .Item("DAUS").Total = 0
                    End If
                ElseIf .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                    .Item("DVIG").Total -= .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured row or a nonzero Cap1 takes the first nonzero Cap. Otherwise DDESC is the
    ''' worker's DiasDescanso.
    ''' </summary>
    Public Overrides Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DDESC").Capturado Or .Item("DDESC").Cap1 <> 0 Then
                    If .Item("DDESC").Cap1 <> 0 Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    ElseIf .Item("DDESC").Cap2 <> 0 Then
                        .Item("DDESC").Total = .Item("DDESC").Cap2
                    ElseIf .Item("DDESC").Cap3 <> 0 Then
                        .Item("DDESC").Total = .Item("DDESC").Cap3
                    ElseIf .Item("DDESC").Cap1 = 0 Then
                        .Item("DDESC").Total = 0
                    Else
                        .Item("DDESC").Total = 0
                    End If
                Else
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the collections to EXENTOS_INDEMNIZACION_G_ and reports any error.
    ''' ProcesarCalculoFiniquito calls it after 32, 32A, 32B and 33 have been set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets FINI to PERC − DEDU only when TipoPago, trimmed and upper-cased, is EFECTIVO. Any other
    ''' type leaves FINI unchanged.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Computes the same net as the cash variant, for a TipoPago of TARJETA or CHEQUE.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    'Nombre:fnUltimoAniversario
    'Tipo: Function Date
    'Descripcion: Detecta la fecha mas reciente del aniversario del Trabajador a partir de la fecha en que se le hizo el primer contrato
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim xCALCULADO As Date
        Dim xANIVERSARIO As Date
        Dim xAniversarioStr As String
        Dim xMES As Integer
        Dim xDIA As Integer
        xMES = FechaIngreso.Month
        xDIA = FechaIngreso.Day
        ' A start date of 29 February has no anniversary in a non-leap year, so 28 February of the
        ' current year is used instead.
        If xMES = 2 And xDIA = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                xAniversarioStr = CStr(xDIA - 1) & "/" & CStr(xMES) & "/" & Date.Now.Year.ToString
            Else
                xAniversarioStr = CStr(xDIA) & "/" & CStr(xMES) & "/" & Date.Now.Year.ToString
            End If
        Else
            xAniversarioStr = CStr(xDIA) & "/" & CStr(xMES) & "/" & Date.Now.Year.ToString
        End If



        ' The string is day/month/year and is read with that exact pattern, whatever the
        ' current culture.
        xANIVERSARIO = DateTime.ParseExact(xAniversarioStr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' If this year's anniversary is still ahead of today, the previous year's is returned. The
        ' result depends on today's date, not on any date of the settlement.
        If DateDiff(DateInterval.Day, xANIVERSARIO, Date.Now) >= 0 Then
            xCALCULADO = xANIVERSARIO
        Else

            ' The previous year's date gets the same 29 February handling, based on whether that
            ' year is a leap year.
            If xMES = 2 And xDIA = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    xAniversarioStr = CStr(xDIA - 1) & "/" & CStr(xMES) & "/" & CStr(Date.Now.Year - 1)
                Else
                    xAniversarioStr = CStr(xDIA) & "/" & CStr(xMES) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                xAniversarioStr = CStr(xDIA) & "/" & CStr(xMES) & "/" & CStr(Date.Now.Year - 1)
            End If

            xCALCULADO = DateTime.ParseExact(xAniversarioStr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return xCALCULADO


    End Function

    ''' <summary>
    ''' The order carries the results. Day counters come first because perceptions and taxes
    ''' read DVIG, DVAC and DPEND. Perceptions feed PGR1 before the totals and ISR, and 44 sets
    ''' EX44 before 44A adds to it. ISR comes after the perception, exempt and taxable totals.
    ''' The steps in this file catch and report their own errors, so a failing step shows a
    ''' message and the rest still run. An error that reaches this run is shown and passed on.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

            ' DVAC runs before DVIG because DVIG subtracts DVAC's Total.
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A and 20B follow 20. Each writes its own row, and of the two only 20A adds to
            ' PGR1.
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_34_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Exemptions for the indemnity items are worked out only after 32, 32A, 32B and 33
            ' have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_42_FONDO_AHORRO_ runs before 44 and 44A because both add concept 42's Total.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_42A_FONDO_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_43_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed here, before the exempt and taxable totals and the deductions, and
            ' again near the end once the deductions are in.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax goes through d_51_ISPT_ProyectaSUBSMen_FIN, which passes the settlement's
            ' AplicaPagoSubs on. d_51_ISPT_ in this file is not called in this run.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            ' 51x and 51xx follow the main tax and read 30, EX30, 21, EX21 and PGR3 as they stand
            ' at this point.
            d_51x_REGLAMENTO_142_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54A_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_ALIMENTACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_CUOTA_POR_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_MULTA_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66D_BAZAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are recalculated after every deduction, and the last two steps run
            ' after them.
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX_fin.ProcesarCalculoFiniquito : " & ex.Message)
            Throw

        End Try

    End Sub

End Class
