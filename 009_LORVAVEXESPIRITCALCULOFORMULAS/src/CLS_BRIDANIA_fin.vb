''' <summary>
''' Extends CLS_BRIDANIA with routines that fill entries of one shared CLS_COLLECTION_CONCEPTOS,
''' addressed by code keys such as "10", "EX10" or "PGR1", and adds ProcesarCalculoFiniquito, which
''' runs these and inherited routines in a fixed sequence. Most amount routines take a Total from
''' captured Cap1, Cap2 or Cap3 values, or derive it from the worker's SueldoDiario and day counts.
''' They then split it into Exento and Gravado against a ceiling built from gPARAMS02.UMA_Diario or
''' SalarioMinimoDf, adding taxable parts to PGR1. Later routines read totals earlier ones wrote, so
''' call order matters. Every routine here traps its own exceptions and shows them in a MessageBox.
''' </summary>
Public Class CLS_BRIDANIA_fin
    Inherits CLS_BRIDANIA
    Dim OPERACION As String

    ''' <summary>
    ''' Prices concepts 10 and 11 from Cap1 units at SueldoDiario / 8, and 17 and 18 from Cap1 units
    ''' at SueldoDiario. Concepts 10, 17 and 18 may instead take Cap2 as a ready amount. It then
    ''' splits 10, 17 and 18 into Exento and Gravado against one shared ceiling cEX. EX10, EX17 and
    ''' EX18 record each exempt part, and each later block subtracts the exempt parts already
    ''' granted, so 10 must be processed before 17 and 17 before 18. Amounts above the exempt share
    ''' are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cEX As Double
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORC As CLS_TRABAJADOR = mTRABAJADOR
            'INICIALIZAR LOS MONTOS DE LA HORAS EXTRAS A CADA CONCEPTO
            lCONCEPTOS("10").Total = 0
            lCONCEPTOS("11").Total = 0
            lCONCEPTOS("EX10").Total = 0
            ' The factor doubles the exemption ceiling once concept 10 has 9 or more Cap1 units:
            ' Cap1 = 8 gives 1, so cEX is 5 daily bases, while Cap1 = 9 gives 2 and cEX is 10
            ' daily bases. The same factor, taken from concept 10, is reused for the 17 and 18
            ' ceilings.
            Dim mFACTOR_HEXTRA As Integer = IIf(lCONCEPTOS("10").Cap1 < 9, 1, 2)
            'LAS HORAS DOBLES
            If lCONCEPTOS("10").Capturado = True Then
                ' Only one of Cap1 (a count) and Cap2 (an amount) may be nonzero. With
                ' SueldoDiario 400 and Cap1 4, the unit rate is 400 / 8 = 50, doubled to 100,
                ' giving a Total of 400. When both or neither are set, Total stays at the 0
                ' assigned above.
                If lCONCEPTOS("10").Cap1 <> 0 And lCONCEPTOS("10").Cap2 = 0 Then
                    lCONCEPTOS("10").Total = mTRABAJADORC.SueldoDiario / 8 * 2 * lCONCEPTOS("10").Cap1
                End If
                If lCONCEPTOS("10").Cap1 = 0 And lCONCEPTOS("10").Cap2 <> 0 Then
                    lCONCEPTOS("10").Total = lCONCEPTOS("10").Cap2
                End If
                ' The exempt base follows the concept's Exento_UMA flag, while the low-wage test
                ' below always compares SueldoDiario with SalarioMinimoDf, whatever that flag
                ' says.
                Dim SalarioMinimo As Double = IIf(lCONCEPTOS("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                cEX = SalarioMinimo * 5 * mFACTOR_HEXTRA
                ' A worker earning at most SalarioMinimoDf per day gets the whole Total exempt, so
                ' Gravado becomes 0 and nothing is added to PGR1.
                If mTRABAJADORC.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lCONCEPTOS("EX10").Total = lCONCEPTOS("10").Total
                    lCONCEPTOS("10").Exento = lCONCEPTOS("10").Total
                    lCONCEPTOS("10").Gravado = lCONCEPTOS("10").Total - lCONCEPTOS("10").Exento
                Else
                    ' Otherwise half the Total is exempt, up to cEX. With a daily base of 250 and
                    ' factor 1, cEX is 1250. A Total of 400 gives EX10 200 and adds 200 to PGR1. A
                    ' Total of 3000 has a half of 1500, above the ceiling, so EX10 is 1250 and
                    ' PGR1 grows by 1750.
                    If ((lCONCEPTOS("10").Total / 2) <= cEX) Then
                        lCONCEPTOS("EX10").Total = lCONCEPTOS("10").Total / 2
                        lCONCEPTOS("PGR1").Total += lCONCEPTOS("10").Total / 2
                        lCONCEPTOS("10").Exento = lCONCEPTOS("10").Total / 2
                        lCONCEPTOS("10").Gravado = lCONCEPTOS("10").Total - lCONCEPTOS("10").Exento
                    Else
                        lCONCEPTOS("EX10").Total = cEX
                        lCONCEPTOS("PGR1").Total += (lCONCEPTOS("10").Total - cEX)
                        lCONCEPTOS("10").Exento = cEX
                        lCONCEPTOS("10").Gravado = lCONCEPTOS("10").Total - lCONCEPTOS("10").Exento
                    End If
                End If
            End If

            'LAS HORAS TRIPLES
            If lCONCEPTOS("11").Capturado = True Then
                ' Concept 11 has no exempt part: the unit rate is tripled, so SueldoDiario 400 and
                ' Cap1 2 give 50 * 3 * 2 = 300, all of it Gravado and added to PGR1. Cap2 is not
                ' used for this concept.
                lCONCEPTOS("11").Total = mTRABAJADORC.SueldoDiario / 8 * 3 * lCONCEPTOS("11").Cap1
                lCONCEPTOS("PGR1").Total += lCONCEPTOS("11").Total
                lCONCEPTOS("11").Exento = 0
                lCONCEPTOS("11").Gravado = lCONCEPTOS("11").Total - lCONCEPTOS("11").Exento
            End If


            'LAS HORAS POR MATERNIDAD
            If lCONCEPTOS("17").Capturado = True Then
                ' Unlike concept 10, the rate here is SueldoDiario itself, not SueldoDiario / 8:
                ' SueldoDiario 400 and Cap1 3 give 400 * 2 * 3 = 2400. Cap2, when it is the only
                ' one set, is taken as the Total.
                If lCONCEPTOS("17").Cap1 <> 0 And lCONCEPTOS("17").Cap2 = 0 Then
                    lCONCEPTOS("17").Total = mTRABAJADORC.SueldoDiario * 2 * lCONCEPTOS("17").Cap1
                End If
                If lCONCEPTOS("17").Cap1 = 0 And lCONCEPTOS("17").Cap2 <> 0 Then
                    lCONCEPTOS("17").Total = lCONCEPTOS("17").Cap2
                End If
                Dim SalarioMinimo As Double = IIf(lCONCEPTOS("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' cEX is rebuilt from this concept's Exento_UMA flag, but with the factor set from
                ' concept 10.
                cEX = SalarioMinimo * 5 * mFACTOR_HEXTRA
                If mTRABAJADORC.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lCONCEPTOS("EX17").Total = lCONCEPTOS("17").Total
                    lCONCEPTOS("17").Exento = lCONCEPTOS("17").Total
                    lCONCEPTOS("17").Gravado = lCONCEPTOS("17").Total - lCONCEPTOS("17").Exento
                Else
                    ' The ceiling is shared with concept 10: half of 17's Total is exempt only
                    ' while it plus EX10 fits under cEX. With cEX 1250, EX10 1000 and a Total of
                    ' 800, 400 + 1000 exceeds 1250, so EX17 becomes the remaining 250 and PGR1
                    ' grows by 800 - 250 = 550.
                    If ((lCONCEPTOS("17").Total / 2) + lCONCEPTOS("EX10").Total <= cEX) Then
                        lCONCEPTOS("EX17").Total = lCONCEPTOS("17").Total / 2
                        lCONCEPTOS("PGR1").Total += lCONCEPTOS("17").Total / 2
                        lCONCEPTOS("17").Exento = lCONCEPTOS("17").Total / 2
                        lCONCEPTOS("17").Gravado = lCONCEPTOS("17").Total - lCONCEPTOS("17").Exento
                    Else
                        lCONCEPTOS("EX17").Total = cEX - lCONCEPTOS("EX10").Total
                        lCONCEPTOS("PGR1").Total += (lCONCEPTOS("17").Total - lCONCEPTOS("EX17").Total)
                        lCONCEPTOS("17").Exento = cEX - lCONCEPTOS("EX10").Total
                        lCONCEPTOS("17").Gravado = lCONCEPTOS("17").Total - lCONCEPTOS("17").Exento
                    End If
                End If
            End If
            'LAS HORAS POR RIESGO TRABAJO
            If lCONCEPTOS("18").Capturado = True Then
                If lCONCEPTOS("18").Cap1 <> 0 And lCONCEPTOS("18").Cap2 = 0 Then
                    ' Concept 18 is priced like 17: SueldoDiario * 2 per Cap1 unit, or Cap2 taken
                    ' as the amount when it is the only one set.
                    lCONCEPTOS("18").Total = mTRABAJADORC.SueldoDiario * 2 * lCONCEPTOS("18").Cap1
                End If
                If lCONCEPTOS("18").Cap1 = 0 And lCONCEPTOS("18").Cap2 <> 0 Then
                    lCONCEPTOS("18").Total = lCONCEPTOS("18").Cap2
                End If
                Dim SalarioMinimo As Double = IIf(lCONCEPTOS("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                cEX = SalarioMinimo * 5 * mFACTOR_HEXTRA
                If mTRABAJADORC.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lCONCEPTOS("EX18").Total = lCONCEPTOS("18").Total
                    lCONCEPTOS("18").Exento = lCONCEPTOS("18").Total
                    lCONCEPTOS("18").Gravado = lCONCEPTOS("18").Total - lCONCEPTOS("18").Exento
                Else
                    ' The remaining room under cEX now excludes both EX10 and EX17. Example: cEX
                    ' 1250, EX10 1000 and EX17 250 leave nothing, so a Total of 600 gives EX18 0
                    ' and Exento 0, and adds all 600 to PGR1.
                    If ((lCONCEPTOS("18").Total / 2) + lCONCEPTOS("EX10").Total + lCONCEPTOS("EX17").Total <= cEX) Then
                        lCONCEPTOS("EX18").Total = lCONCEPTOS("18").Total / 2
                        lCONCEPTOS("PGR1").Total += lCONCEPTOS("18").Total / 2
                        lCONCEPTOS("18").Exento = lCONCEPTOS("18").Total / 2
                        lCONCEPTOS("18").Gravado = lCONCEPTOS("18").Total - lCONCEPTOS("18").Exento
                    Else
                        lCONCEPTOS("EX18").Total = cEX - lCONCEPTOS("EX10").Total - lCONCEPTOS("EX17").Total
                        ' When earlier concepts have already used up the ceiling, the difference
                        ' can be zero or negative. It is clamped to 0, so 18's Exento does not go
                        ' below zero and the whole Total counts as Gravado.
                        If lCONCEPTOS("EX18").Total <= 0 Then
                            lCONCEPTOS("EX18").Total = 0
                        End If
                        lCONCEPTOS("PGR1").Total += (lCONCEPTOS("18").Total - lCONCEPTOS("EX18").Total)
                        lCONCEPTOS("18").Exento = lCONCEPTOS("EX18").Total
                        lCONCEPTOS("18").Gravado = lCONCEPTOS("18").Total - lCONCEPTOS("18").Exento
                    End If
                    If lCONCEPTOS("EX18").Total <= 0 Then
                        lCONCEPTOS("EX18").Total = 0
                    End If

                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with whatever totals were
            ' written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 19 has Cap1, Cap2 or Capturado. Cap2 is used first, as the count
    ''' multiplied by SueldoDiario and gPARAMS02.PrimaDominical. Only when Cap2 is 0 does Cap1 serve
    ''' as the count, and only after the worker passes the exclusion checks. The exempt part is one
    ''' daily base per counted unit, and any excess goes to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("19").Cap1 <> 0 Or lCONCEPTOS("19").Cap2 <> 0 Or lCONCEPTOS("19").Capturado Then
                If lCONCEPTOS("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 400 and a PrimaDominical factor of 0.25 give a
                    ' Total of 200. With a daily base of 250 the exempt limit is 2 * 250 = 500, so
                    ' the whole 200 is exempt and PGR1 is untouched. This branch skips the
                    ' exclusion checks used for Cap1.
                    lCONCEPTOS("19").Total = lCONCEPTOS("19").Cap2 * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim zona As Double = IIf(lCONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A Total exactly equal to the limit falls into the Else branch, which yields
                    ' the same Exento the first branch would.
                    If lCONCEPTOS("19").Total > (zona * lCONCEPTOS("19").Cap2) Then
                        lCONCEPTOS("EX19").Total = zona * lCONCEPTOS("19").Cap2
                        lCONCEPTOS("PGR1").Total += (lCONCEPTOS("19").Total - (zona * lCONCEPTOS("19").Cap2))
                        lCONCEPTOS("19").Exento = zona * lCONCEPTOS("19").Cap2
                        lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                    Else
                        lCONCEPTOS("EX19").Total = lCONCEPTOS("19").Total
                        lCONCEPTOS("19").Exento = lCONCEPTOS("19").Total
                        lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                    End If

                Else
                    If lCONCEPTOS("19").Cap1 <> 0 Then
                        ' InStr looks for the trimmed TipoTrabajador anywhere inside the
                        ' configured list string, so a key that is a substring of another listed
                        ' key also matches. Any match, here or in the department and position
                        ' lists below, clears Capturado and returns without setting Total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, lTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            lCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, lTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            lCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, lTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            lCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose trimmed Descanso1 or Descanso2 equals "DOMINGO" is
                        ' excluded in the same way.
                        If lTRABAJADOR.Descanso1.Trim = "DOMINGO" Or lTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            'VERIFICAR POLITICAS DE PAGO DE PRIMA DOMINICAL
                            lCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        lCONCEPTOS("19").Total = lCONCEPTOS("19").Cap1 * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ZONA As Double = IIf(lCONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same split as the Cap2 branch, but with Cap1 as the count. Cap1 3,
                        ' SueldoDiario 1000 and a factor of 0.25 give 750. With a base of 200 the
                        ' limit is 600, so EX19 is 600 and PGR1 grows by 150.
                        If lCONCEPTOS("19").Total > (ZONA * lCONCEPTOS("19").Cap1) Then
                            lCONCEPTOS("EX19").Total = ZONA * lCONCEPTOS("19").Cap1
                            lCONCEPTOS("PGR1").Total += (lCONCEPTOS("19").Total - (ZONA * lCONCEPTOS("19").Cap1))
                            lCONCEPTOS("19").Exento = ZONA * lCONCEPTOS("19").Cap1
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        Else
                            lCONCEPTOS("EX19").Total = lCONCEPTOS("19").Total
                            lCONCEPTOS("19").Exento = lCONCEPTOS("19").Total
                            lCONCEPTOS("19").Gravado = lCONCEPTOS("19").Total - lCONCEPTOS("19").Exento
                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 20A. A captured 20A is priced from Cap1 days or taken from Cap2, and is fully
    ''' Gravado. Otherwise the days accrued since the last anniversary are prorated from
    ''' PrestacionVacaciones. ClaveFiniquito "F09" is the exception: it reads a day count from
    ''' mFINIQUITO.FactoresDiferentes by completed years. The resulting days go into DVAC and may be
    ''' copied into concept 21's Cap1 for p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            Dim DiasPendientes As Integer
            If lCONCEPTOS("20A").Capturado = True Then
                If lCONCEPTOS("20A").Cap1 <> 0 Then
                    ' Cap1 is days at SueldoDiario, e.g. 3 * 400 = 1200; with Cap1 0, Cap2 is the
                    ' amount. Either way the whole Total is added to PGR1.
                    lCONCEPTOS("20A").Total = lCONCEPTOS("20A").Cap1 * lTRABAJADOR.SueldoDiario
                Else
                    lCONCEPTOS("20A").Total = lCONCEPTOS("20A").Cap2
                End If
                lCONCEPTOS("PGR1").Total += lCONCEPTOS("20A").Total
                lCONCEPTOS("20A").Exento = 0
                lCONCEPTOS("20A").Gravado = lCONCEPTOS("20A").Total - lCONCEPTOS("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim DiasTrabajados As Double = 0
                    Dim VfechaIngreso As Date
                    ' If FechaBaja is earlier than the anniversary date obtained from
                    ' FechaIngreso, the start moves back one year, so the count below does not
                    ' start after FechaBaja.
                    VfechaIngreso = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < VfechaIngreso Then
                        VfechaIngreso = DateAdd(DateInterval.Year, -1, VfechaIngreso)
                    End If
                    ' The +1 counts both ends: a start of 1 March and a FechaBaja of 10 March give
                    ' DateDiff 9, so 10 days.
                    DiasPendientes = DateDiff(DateInterval.Day, VfechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    'Prima vacacional Relativa
                    Dim pvraV, pvraRe As Double
                    ' Accrued days are PrestacionVacaciones / 365 per calendar day; DiasTrabajados
                    ' is 0, so nothing else is added. Example: PrestacionVacaciones 12 and 73 days
                    ' give 12 / 365 * 73 = 2.4 days, and with SueldoDiario 400 a Total of 960.
                    pvraV = lTRABAJADOR.PrestacionVacaciones / 365
                    pvraRe = DiasTrabajados
                    pvraRe += pvraV * DiasPendientes
                    Dim TotalVacaciones As Double = pvraRe * lTRABAJADOR.SueldoDiario
                    Dim TotalPrimaV = lCONCEPTOS("20A").Total * lTRABAJADOR.PrestacionPrimaVacacional / 100
                    ' Cap1 keeps the fractional days, so DVAC below and concept 21's Cap1 receive
                    ' the same value.
                    lCONCEPTOS("20A").Cap1 = pvraRe
                    lCONCEPTOS("20A").Total = TotalVacaciones
                    lCONCEPTOS("PGR1").Total += TotalVacaciones
                    lCONCEPTOS("20A").Exento = 0
                    lCONCEPTOS("20A").Gravado = lCONCEPTOS("20A").Total - lCONCEPTOS("20A").Exento
                    ' Clearing 21's Cap1 and Capturado lets the block after the outer If copy the
                    ' 20A days into it, provided 21's Cap3 is also 0.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Completed years are the inclusive day count divided by 365 with integer
                    ' division, with a minimum of 1: 800 days give 2, and 200 days give 0 and
                    ' therefore 1. The Decimal.Truncate step does not change an already whole
                    ' value.
                    DiasPendientes = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    DiasPendientes = DiasPendientes \ 365
                    DiasPendientes = Decimal.Truncate(DiasPendientes)
                    DiasPendientes = IIf(DiasPendientes <= 0, 1, DiasPendientes)
                    Dim pvraRe As Double = 0
                    Dim dtDatosEmpleado As DataTable
                    ' Only the first row's VACACIONES_DIF is read, and a DBNull value becomes 0. A
                    ' returned table with no rows makes Rows(0) throw, which the Catch reports.
                    ' Nothing is added to PGR1 in this branch.
                    dtDatosEmpleado = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasPendientes)
                    If Not dtDatosEmpleado Is Nothing Then
                        Dim Row As DataRow
                        Row = dtDatosEmpleado.Rows(0)
                        pvraRe = IIf(Not IsDBNull(Row("VACACIONES_DIF")), Row("VACACIONES_DIF"), 0)
                    End If
                    lCONCEPTOS("20A").Cap1 = pvraRe
                    lCONCEPTOS("20A").Total = (pvraRe * lTRABAJADOR.SueldoDiario)
                    lCONCEPTOS("20A").Exento = 0
                    lCONCEPTOS("20A").Gravado = lCONCEPTOS("20A").Total - lCONCEPTOS("20A").Exento
                End If

            End If
            ' DVAC takes 20A's Cap1 in every path. When the captured branch used Cap2 as an
            ' amount, Cap1 is 0 and DVAC becomes 0.
            mCONCEPTOS("DVAC").Total = lCONCEPTOS("20A").Cap1

            ' Concept 21 gets 20A's days only when its Cap1, Cap3 and Capturado are all unset.
            ' Setting Capturado to True then sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
            ' branch with these days.
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = lCONCEPTOS("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 20B from a day balance. That balance is Cap1 when captured; otherwise, when
    ''' PagaVac is "SI", it comes from SALDO, PRESTACION and DURACION in the first
    ''' gdtVACACIONESSALDOS row for the worker's ClaveTrabajador. The Total is days times
    ''' SueldoDiario and fully Gravado; nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lFINIQUITO As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
            Dim mDias As Integer = 0
            Dim mPrestacion As Integer = 0
            Dim mDuracion As Integer = 0

            If lCONCEPTOS("20B").Capturado = True Then
                mDias = lCONCEPTOS("20B").Cap1
            Else
                If lFINIQUITO.PagaVac = "SI" Then
                    Dim Vacacionesdv() As DataRow
                    ' The worker key is placed between single quotes in a DataTable.Select filter,
                    ' and only the first matching row is used.
                    Vacacionesdv = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & lFINIQUITO.ClaveTrabajador & "'")
                    ' No matching row, or PagaVac other than "SI", leaves all three counts at 0,
                    ' so the Total becomes 0.
                    If Vacacionesdv.Length > 0 Then
                        mDias = Vacacionesdv(0)("SALDO")
                        mPrestacion = Vacacionesdv(0)("PRESTACION")
                        mDuracion = Vacacionesdv(0)("DURACION")
                        lCONCEPTOS("20B").Cap1 = mDias
                        lCONCEPTOS("20B").Cap2 = mPrestacion
                        lCONCEPTOS("20B").Cap3 = mDuracion
                    End If
                End If
            End If
            'Saldo De vacaciones 
            lCONCEPTOS("20B").Cap1 = mDias
            ' The three Cap fields are rewritten from the locals in every path, so a captured 20B
            ' keeps its Cap1 but its Cap2 and Cap3 become 0. Example: 5 days at SueldoDiario 400
            ' give a Total of 2000.
            lCONCEPTOS("20B").Cap2 = mPrestacion
            lCONCEPTOS("20B").Cap3 = mDuracion
            lCONCEPTOS("20B").Total = mDias * lTRABAJADOR.SueldoDiario
            lCONCEPTOS("20B").Exento = 0
            lCONCEPTOS("20B").Gravado = lCONCEPTOS("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between p_21_PRIMA_VACACIONAL_CAPTURADA_ and p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' Concept 21 counts as captured when Capturado is set or Cap3 is nonzero. That includes the
    ''' case where p_20A_VacacionesProporcion copied its days into 21 and set Capturado. Only in the
    ''' captured case is Cap2 loaded from the worker's f_pvaca before delegating.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            If lCONCEPTOS("21").Capturado Or lCONCEPTOS("21").Cap3 <> 0 Then
                lCONCEPTOS("21").Cap2 = lTRABAJADOR.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(lTRABAJADOR,
                                                 lPERIODO,
                                                 lCONCEPTOS,
                                                 lCONCEPTOSANUALES)
            Else
                'CALCULO PROPORCIONAL
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR,
                                                    lPERIODO,
                                                    lCONCEPTOS,
                                                    lCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 30 from a captured amount, or from PrestacionAguinaldo prorated over days
    ''' worked in the current calendar year. For ClaveFiniquito "F09" it instead uses a day count
    ''' read by completed years. The exempt part is then capped at 30 daily bases, less the EX30
    ''' already accumulated for the year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            If lCONCEPTOS("30").Capturado Then
                ' In the captured branch both Cap1 and Cap2 are amounts, not days; Cap1 wins when
                ' both are set.
                If lCONCEPTOS("30").Cap1 <> 0 Then
                    lCONCEPTOS("30").Total = lCONCEPTOS("30").Cap1
                ElseIf lCONCEPTOS("30").Cap2 <> 0 Then
                    lCONCEPTOS("30").Total = lCONCEPTOS("30").Cap2
                Else
                    lCONCEPTOS("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim DiasTrabajados As Integer = 0
                    ' The count starts on 1 January of the machine's current year, taken from
                    ' Date.Now rather than from the period, or on FechaIngreso when the worker
                    ' joined later. With day and month both 01, the string parses the same whether
                    ' the culture reads the day or the month first.
                    Dim mFechaIngresoCalculado As Date = CDate("01/01/" & Date.Now.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= mFechaIngresoCalculado Then
                        mFechaIngresoCalculado = mFINIQUITO.FechaIngreso
                    End If
                    'consultar los ausenticmos en la fechas de corte para sacar los días trabajados
                    Dim AusentismosTrabajdor As DataTable = mTRABAJADOR.GetAusentismos
                    Dim dataRows() As DataRow
                    Dim PreCaptura As String
                    Dim cantidadausentismos As Integer
                    If Not AusentismosTrabajdor Is Nothing Then
                        ' The dates are written MM/dd/yyyy inside # delimiters, which
                        ' DataTable.Select reads as month/day/year. Each matching row counts as
                        ' one absent day, and a missing absences table leaves the count at 0.
                        PreCaptura = "(fecha_ausentismo>=#" & Format(mFechaIngresoCalculado, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dataRows = AusentismosTrabajdor.Select(PreCaptura)
                        cantidadausentismos = dataRows.Length
                    End If
                    ' DateDiff plus the day added below counts both the start and the end day.
                    ' Absences of type F, P, X and S in the range are subtracted. A leave date
                    ' before the start date sets the days to zero.
                    DiasTrabajados = DateDiff(DateInterval.Day, mFechaIngresoCalculado, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    DiasTrabajados -= cantidadausentismos
                    If mFINIQUITO.FechaBaja >= mFechaIngresoCalculado Then
                        DiasTrabajados += 1
                    Else
                        DiasTrabajados = 0
                    End If

                    Dim Aguinaldo As Double
                    Dim BajaEntreAño As Integer
                    ' Example: a start of 1 January, a FechaBaja of 31 March in a non-leap year
                    ' and 5 absences give 89 - 5 + 1 = 85 days. PrestacionAguinaldo 15 then gives
                    ' 15 / 365 * 85 = 3.49 days, and SueldoDiario 400 a Total of about 1397.
                    Aguinaldo = lTRABAJADOR.PrestacionAguinaldo / 365
                    BajaEntreAño = DiasTrabajados
                    Dim pvraV, pvraRe As Double
                    pvraV = Aguinaldo * BajaEntreAño
                    pvraRe = pvraV * lTRABAJADOR.SueldoDiario
                    lCONCEPTOS("30").Cap1 = Aguinaldo * BajaEntreAño
                    lCONCEPTOS("30").Total = pvraRe
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim DiasPendientes As Integer
                    DiasPendientes = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ' Completed years are counted as in p_20A_VacacionesProporcion: inclusive days
                    ' \ 365, with a minimum of 1.
                    DiasPendientes = DiasPendientes \ 365
                    DiasPendientes = Decimal.Truncate(DiasPendientes)
                    DiasPendientes = IIf(DiasPendientes <= 0, 1, DiasPendientes)
                    ' pvraRe is an Integer, so AGUINALDO_DIF is converted to whole days before
                    ' Cap1 and Total are set.
                    Dim pvraRe As Integer = 0
                    Dim dtDatosEmpleado As DataTable
                    dtDatosEmpleado = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasPendientes)
                    If Not dtDatosEmpleado Is Nothing Then
                        Dim Row As DataRow
                        Row = dtDatosEmpleado.Rows(0)
                        pvraRe = IIf(Not IsDBNull(Row("AGUINALDO_DIF")), Row("AGUINALDO_DIF"), 0)
                    End If
                    lCONCEPTOS("30").Cap1 = pvraRe
                    lCONCEPTOS("30").Total = (pvraRe * lTRABAJADOR.SueldoDiario)
                End If
            End If


            ' Example: a daily base of 100 gives 3000, and with 1000 already in EX30's
            ' AcumuladoAnual the remaining room is 2000. A Total of 2500 then gets Exento 2000 and
            ' Gravado 500, and a Total of 1500 is fully exempt. Once the room reaches 0,
            ' everything is Gravado.
            Dim zona As Double = IIf(lCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            zona -= mANUALES("EX30").AcumuladoAnual
            zona = IIf(zona < 0, 0, zona)
            ' A Total exactly equal to a positive room matches none of the three branches, so EX30
            ' and 30's Exento and Gravado keep their earlier values. Nothing is added to PGR1 in
            ' this method.
            If lCONCEPTOS("30").Total > zona And zona > 0 Then
                lCONCEPTOS("EX30").Total = zona
                lCONCEPTOS("30").Exento = zona
                lCONCEPTOS("30").Gravado = lCONCEPTOS("30").Total - lCONCEPTOS("30").Exento
            ElseIf lCONCEPTOS("30").Total < zona And zona > 0 Then
                lCONCEPTOS("EX30").Total = lCONCEPTOS("30").Total
                lCONCEPTOS("30").Exento = lCONCEPTOS("30").Total
                lCONCEPTOS("30").Gravado = lCONCEPTOS("30").Total - lCONCEPTOS("30").Exento
            ElseIf zona = 0 Then
                lCONCEPTOS("EX30").Total = 0
                lCONCEPTOS("30").Exento = 0
                lCONCEPTOS("30").Gravado = lCONCEPTOS("30").Total - lCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 32. For any ClaveFiniquito other than "F05", a captured 32 is priced from
    ''' Cap1 days at SueldoDiario or taken from Cap2 or Cap3. Otherwise the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias sets Cap1 in days
    ''' and the Total. For "F05" the daily rate is 32's own Cap3 instead of SueldoDiario, whether or
    ''' not 32 is captured.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim lFINIQUITO As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
            With lCONCEPTOS("32")
                If .Capturado = True And lFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * lTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If lFINIQUITO.ClaveFiniquito <> "F05" Then
                        If lFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is converted back to days: AntiguedadMonto 12000 at
                            ' SueldoDiario 400 gives Cap1 30. Each source that is found exits at
                            ' once, so later sources are ignored.
                            .Cap1 = lFINIQUITO.AntiguedadMonto / lTRABAJADOR.SueldoDiario
                            .Total = lFINIQUITO.AntiguedadMonto
                            Exit Function
                        ElseIf lFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days: IndemnizacionMeses 3 gives Cap1 90 and, at
                            ' SueldoDiario 400, a Total of 36000.
                            .Cap1 = lFINIQUITO.IndemnizacionMeses * 30
                            .Total = lFINIQUITO.IndemnizacionMeses * 30 * lTRABAJADOR.SueldoDiario
                            Exit Function
                        ElseIf lFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = lFINIQUITO.IndeminizacionDias
                            .Total = lFINIQUITO.IndeminizacionDias * lTRABAJADOR.SueldoDiario
                            Exit Function
                        ElseIf lFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = lFINIQUITO.AntiguedadDias
                            .Total = lFINIQUITO.AntiguedadDias * lTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' Same order of sources, but priced at Cap3: with Cap3 500 and
                        ' IndeminizacionDias 20 the Total is 10000. If every source is 0, in
                        ' either branch, Cap1 and Total keep their earlier values.
                        If lFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = lFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = lFINIQUITO.AntiguedadMonto
                            Exit Function
                        ElseIf lFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = lFINIQUITO.IndemnizacionMeses * 30
                            .Total = lFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                            Exit Function
                        ElseIf lFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = lFINIQUITO.IndeminizacionDias
                            .Total = lFINIQUITO.IndeminizacionDias * .Cap3
                            Exit Function
                        ElseIf lFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = lFINIQUITO.AntiguedadDias
                            .Total = lFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 32A from Cap1 or Cap2 when captured. Otherwise it is computed for
    ''' ClaveFiniquito "F03" and again for workers with Antiguedad of 15 or more. Both blocks apply
    ''' the same formula, so a worker meeting both conditions gets the same values twice, and a
    ''' worker meeting neither keeps 32A's earlier values.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim MontoExento As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("32A").Capturado = True Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim VeintePivot As Double
                    VeintePivot = mFINIQUITO.AntiguedadDias
                    ' Years are AntiguedadDias / 365, rounded up when the fraction is 0.49 or more
                    ' and otherwise kept fractional: 1000 days give 2.74, rounded to 3, while 900
                    ' days give about 2.47 and stay so.
                    VeintePivot = VeintePivot / 365
                    If VeintePivot - Decimal.Truncate(VeintePivot) >= 0.49 Then
                        VeintePivot = Decimal.Truncate(VeintePivot) + 1
                    Else
                        VeintePivot = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = (VeintePivot) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then 'requiere calculo por años de antiguedad
                    Dim VeintePivot As Double
                    VeintePivot = mFINIQUITO.AntiguedadDias
                    VeintePivot = VeintePivot / 365
                    If VeintePivot - Decimal.Truncate(VeintePivot) >= 0.49 Then
                        VeintePivot = Decimal.Truncate(VeintePivot) + 1
                    Else
                        VeintePivot = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = (VeintePivot) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is set only when captured, from Cap1 as an amount; otherwise its Total is left
    ''' as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("32B").Capturado = True Then
                lCONCEPTOS("32B").Total = lCONCEPTOS("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 33 with a daily base capped at twice MontoExento, which is the UMA when
    ''' AplicaUma is "SI" and SalarioMinimoDf otherwise. A captured Cap1 is multiplied by that base,
    ''' and Cap2 is an amount. Uncaptured values are computed for "F03" and for Antiguedad 15 or
    ''' more with the same formula, the later block overwriting the first with equal values.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim MontoExento As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Only a SueldoDiario strictly above twice the base is capped: with a base of
                    ' 100, SueldoDiario 450 is priced at 200, while 180 is priced at 180.
                    If mTRABAJADOR.SueldoDiario > MontoExento * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (MontoExento * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim Añospivot As Double
                    Añospivot = mFINIQUITO.Antiguedad
                    ' Years round up from a fraction of 0.49 and truncate below it. Example:
                    ' Antiguedad 7.6 gives 8. With a base of 100, SueldoDiario 450 and
                    ' PrimaAntiguedad 12, the Total is 200 * 12 * 8 = 19200, while Cap1 stores the
                    ' 12.
                    If Añospivot - Decimal.Truncate(Añospivot) >= 0.49 Then
                        Añospivot = Decimal.Truncate(Añospivot) + 1
                    Else
                        Añospivot = Decimal.Truncate(Añospivot)
                    End If
                    If mTRABAJADOR.SueldoDiario > MontoExento * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (MontoExento * 2) * mFINIQUITO.PrimaAntiguedad * Añospivot
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Añospivot
                    End If
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then 'Requiere calculo por años de antiguedad
                    Dim Añospivot As Double
                    Añospivot = mFINIQUITO.Antiguedad
                    If Añospivot - Decimal.Truncate(Añospivot) >= 0.49 Then
                        Añospivot = Decimal.Truncate(Añospivot) + 1
                    Else
                        Añospivot = Decimal.Truncate(Añospivot)
                    End If
                    If mTRABAJADOR.SueldoDiario > MontoExento * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (MontoExento * 2) * mFINIQUITO.PrimaAntiguedad * Añospivot
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Añospivot
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount; an uncaptured one keeps the Total already present.
    ''' Either way the Total is fully Gravado and added to PGR1, so calling this twice adds it
    ''' twice.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("40B").Capturado = True Then
                lCONCEPTOS("40B").Total = lCONCEPTOS("40B").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("40B").Total
            lCONCEPTOS("40B").Exento = 0
            lCONCEPTOS("40B").Gravado = lCONCEPTOS("40B").Total - lCONCEPTOS("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("41A").Capturado = True Then
                ' Cap2 takes precedence over Cap1, and the chosen amount is copied into 53E. The
                ' Total is added to PGR1 and is fully Gravado even when 41A is not captured.
                If lCONCEPTOS("41A").Cap2 <> 0 Then
                    lCONCEPTOS("41A").Total = lCONCEPTOS("41A").Cap2
                Else
                    lCONCEPTOS("41A").Total = lCONCEPTOS("41A").Cap1
                End If
                lCONCEPTOS("53E").Total = lCONCEPTOS("41A").Total
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("41A").Total
            lCONCEPTOS("41A").Exento = 0
            lCONCEPTOS("41A").Gravado = lCONCEPTOS("41A").Total - lCONCEPTOS("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If lCONCEPTOS("41C").Capturado = True Then
                ' Cap1 counts days at SueldoDiario. The resulting amount is also written into 40B
                ' as a fully Gravado total, overwriting any earlier 40B value, while only 41C's
                ' Total is added to PGR1 here.
                lCONCEPTOS("41C").Total = lCONCEPTOS("41C").Cap1 * lTRABAJADOR.SueldoDiario
                lCONCEPTOS("40B").Total = lCONCEPTOS("41C").Total
                lCONCEPTOS("40B").Exento = 0
                lCONCEPTOS("40B").Gravado = lCONCEPTOS("40B").Total - lCONCEPTOS("40B").Exento
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("41C").Total
            lCONCEPTOS("41C").Exento = 0
            lCONCEPTOS("41C").Gravado = lCONCEPTOS("41C").Total - lCONCEPTOS("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Concept 44 is fully exempt in both branches, and its exempt amount is assigned to
            ' EX44. When captured, the first nonzero of Cap1, Cap2 and Cap3 is the amount.
            ' Otherwise the amount is the saldo under key "54", when present, plus concept 42's
            ' Total. Without a "54" saldo, 42's Total is added to whatever 44 held before.
            ' Example: a saldo of 5000 and a 42 of 300 give 5300.
            With mCONCEPTOS("44")
                If .Capturado = True Then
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
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
                'aqui va el monto del trabajador y el 42 fondo de ahorro trabajador
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Mirrors p_44_LiquidacionFondoAhorroTrabajador with the "54A" saldo. Its uncaptured
            ' branch adds the exempt amount to EX44, so EX44 holds the sum of 44 and 44A only if
            ' the routine for 44 assigned it first. Its captured branch assigns EX44 instead of
            ' adding to it.
            With mCONCEPTOS("44A")
                If .Capturado = True Then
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
                    If Not mSALDOS("54A") Is Nothing Then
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
    ''' Builds concept 45 from a day count, and caps its exempt part at a daily base times those
    ''' days, counting the monthly amount already accumulated against that cap.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODOFIN As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mDVIGENTES As Integer
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(lTRABAJADOR.Clave.Trim, mPERIODOFIN.Ejercicio, mPERIODOFIN.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(lTRABAJADOR.Clave.Trim, mPERIODOFIN.Ejercicio, mPERIODOFIN.MesAcumula)

            ' The day count is DVIG when only it is nonzero, DNOM whenever DNOM is nonzero, and 0
            ' when both are 0; SEPD and DPEND are then added. Example: DVIG 15, DNOM 0, SEPD 2 and
            ' DPEND 0 give 17.
            If (lCONCEPTOS("DVIG").Total <> 0 And lCONCEPTOS("DNOM").Total = 0) Then
                mDVIGENTES = lCONCEPTOS("DVIG").Total
            ElseIf (lCONCEPTOS("DVIG").Total = 0 And lCONCEPTOS("DNOM").Total <> 0) Then

                mDVIGENTES = lCONCEPTOS("DNOM").Total
            ElseIf (lCONCEPTOS("DVIG").Total <> 0 And lCONCEPTOS("DNOM").Total <> 0) Then
                mDVIGENTES = lCONCEPTOS("DNOM").Total
            End If
            mDVIGENTES = mDVIGENTES + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total
            ' The * 30 and / 30 cancel, so the cap is the daily base times the days: a base of 100
            ' and 17 days give 1700.
            Dim mVales As Double = IIf(lCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            mVales = ((mVales / 30) * mDVIGENTES)
            Dim Gravado As Double = 0

            lCONCEPTOS("45").Total = Gravado
            If lCONCEPTOS("45").Capturado = True Then
                Gravado = lCONCEPTOS("45").Cap1
            Else
                ' The uncaptured amount is SueldoDiario times days times ValesDespensaSp when the
                ' trimmed TipoTrabajador begins with "S", and times ValesDespensaCp otherwise.
                Dim mpercen As Double
                If (Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                    mpercen = gPARAMS02.ValesDespensaSp
                Else
                    mpercen = gPARAMS02.ValesDespensaCp
                End If
                Gravado = lTRABAJADOR.SueldoDiario * mDVIGENTES * mpercen

            End If
            lCONCEPTOS("45").Total = Gravado
            If Gravado <> 0 And lCONCEPTOS("45").Cap2 = 0 Then

                If mVales > 0 Then
                    If ((Gravado + lANUALES("45").AcumuladoMensual) > mVales) Then
                        Gravado = mVales
                    End If
                End If
                If Gravado - Decimal.Truncate(Gravado) > 0.5 Then
                    Gravado = Decimal.Truncate(Gravado) + 1
                Else
                    Gravado = Decimal.Truncate(Gravado)
                End If

                ' The exemption uses 45's Total. It is fully exempt while Total plus the monthly
                ' accumulation stays within the cap, and limited to the cap otherwise. Example: a
                ' Total of 800, 500 accumulated and a cap of 1700 give Exento 800 and add nothing
                ' to PGR1. This step runs only when the amount is nonzero and Cap2 is 0.
                Dim Exento As Double = IIf((lCONCEPTOS("45").Total + lANUALES("45").AcumuladoMensual) <= mVales, lCONCEPTOS("45").Total, mVales)

                lCONCEPTOS("EX49").Total = Exento
                lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX49").Total
                lCONCEPTOS("PGR1").Total += (lCONCEPTOS("45").Total - lCONCEPTOS("EX49").Total)
                lCONCEPTOS("49").Exento = Exento
                lCONCEPTOS("49").Gravado = lCONCEPTOS("49").Total - lCONCEPTOS("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 45A, which starts at 0 and gets a value only when captured. Cap2 is used as a
    ''' fixed Total. Otherwise Cap1 is a monthly amount prorated over 30 days by the counted days
    ''' and capped at 30 daily bases. The result is fully Gravado and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            lCONCEPTOS("45A").Total = 0

            lTRABAJADOR.LoadKardexBasico()


            Dim DiasDelMes As Double = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            Dim NORMALES As Double
            ' The counted days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO from this run.
            ' Example: 15 + 2 + 2 + 0 - 1 + 0 = 18 days with Cap1 900 gives 900 / 30 * 18 = 540.
            ' With a base of 100 the cap is 3000, so 540 stands.
            NORMALES = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total
            NORMALES -= lCONCEPTOS("DAUS").Total
            NORMALES += lCONCEPTOS("DIASO").Total

            Dim NORMALES2 As Double
            NORMALES2 = lANUALES("DVIG").AcumuladoMensual + lANUALES("DVAC").AcumuladoMensual + lANUALES("SEPD").AcumuladoMensual + lANUALES("DPEND").AcumuladoMensual
            NORMALES2 -= lANUALES("DAUS").AcumuladoMensual
            NORMALES2 += lANUALES("DIASO").AcumuladoMensual
            Dim mVales As Double
            mVales = IIf(lCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ' Math.Round without a mode rounds a .5 result to the even whole number, so the cap is
            ' a whole amount.
            mVales = System.Math.Round(mVales, 0)
            If lCONCEPTOS("45A").Capturado = True Then
                If lCONCEPTOS("45A").Cap2 <> 0 Then 'BANDERA TOTAL
                    lCONCEPTOS("45A").Total = lCONCEPTOS("45A").Cap2
                Else
                    lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / 30 * (NORMALES))
                    If lCONCEPTOS("45A").Total > mVales Then  ' SI EL TOTAL ES MAYOR QUE EL MAXIMO
                        lCONCEPTOS("45A").Total = mVales
                    End If
                End If
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("45A").Total
            lCONCEPTOS("45A").Exento = 0
            lCONCEPTOS("45A").Gravado = lCONCEPTOS("45A").Total - lCONCEPTOS("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes the Total, and all
            ' zeros give 0.
            With mCONCEPTOS("49Y")
                If .Capturado = True Then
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
                    If Not mSALDOS("49Y") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Only a captured 49Z is set, by the same first-nonzero rule; otherwise its Total is
            ' left untouched.
            With mCONCEPTOS("49Z")
                If .Capturado = True Then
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
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             AplicaPagoSubs As Boolean)

        Try
            ' The whole calculation is handed to CalculaISRFiniquitoIncisoC, with AplicaPagoSubs
            ' passed through unchanged. Because the method is Overridable, a derived class can
            ' replace this step.
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured 53 takes Cap1. Otherwise 53 mirrors 45's Total, with a negative 45
            ' floored at 0, so this must run after p_45_ValesDespensa_FIN.
            If lCONCEPTOS("53").Capturado = True Then
                lCONCEPTOS("53").Total = lCONCEPTOS("53").Cap1
            ElseIf lCONCEPTOS("45").Total < 0 Then
                lCONCEPTOS("53").Total = 0
            Else
                lCONCEPTOS("53").Total = lCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' An uncaptured 54B is the "54" and "54A" saldos plus twice concept 42's Total, less
            ' what 54B has already accumulated for the year. Example: 5000 + 5000 + 2 * 300 - 1000
            ' = 9600. When "54" is missing the Total is left unchanged. When "54" exists but "54A"
            ' does not, reading its Saldo raises an exception that the Catch reports.
            Dim Ac54 As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
                Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If .Capturado = True Then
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
                    'LO DEVUELTO 
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (lCONCEPTOS("42").Total * 2) - Ac54
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Sets concept 58 from a captured Cap1, from gPARAMS02.CuotaSindicalMonto as a flat
            ' amount, or from a daily percentage. Which one applies depends on the worker's
            ' CategoriaFactor and on the company and branch keys.
            Dim mLimiteExento As Double = IIf(lCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' 58 is reset to 0 first, so a worker with no DVIG days, or one who matches neither
            ' rule below, ends with no charge.
            lCONCEPTOS("58").Total = 0
            If lCONCEPTOS("58").Capturado = True Then
                lCONCEPTOS("58").Total = lCONCEPTOS("58").Cap1
            Else
                If lCONCEPTOS("DVIG").Total = 0 Then

                ElseIf (lTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (Not (lTRABAJADOR.ClaveCompania.Trim = "001" _
                    Or lTRABAJADOR.ClaveCompania.Trim = "002" Or lTRABAJADOR.ClaveCompania.Trim = "003" Or _
                    lTRABAJADOR.ClaveCompania.Trim = "004" Or lTRABAJADOR.ClaveCompania.Trim = "006" Or _
                    lTRABAJADOR.ClaveCompania.Trim = "012" Or lTRABAJADOR.ClaveCompania.Trim = "009")) _
                    Or (lTRABAJADOR.ClaveCompania.Trim = "005" And lTRABAJADOR.ClaveSucursal.Trim <> "005")) Then
                    ' Because And binds tighter than Or, the flat amount applies in two cases. The
                    ' first is category "S" workers with a nonzero configured amount outside the
                    ' listed company keys. The second is any company "005" worker whose
                    ' ClaveSucursal is not "005", whatever the category or configured amount.
                    lCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf lTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Other category "S" workers pay 3% of SueldoDiario per counted day, with days
                    ' DVIG + DPEND - DAUS: SueldoDiario 400 and 15 + 0 - 1 = 14 days give 400 *
                    ' 0.03 * 14 = 168.
                    Dim mDvigente As Double = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DPEND").Total - lCONCEPTOS("DAUS").Total
                    lCONCEPTOS("58").Total = lTRABAJADOR.SueldoDiario * 0.03 * mDvigente
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Applies only to company keys "009" or "012", category "S" and at least one DNOM day.
            ' AndAlso skips the second group when the company does not match.
            If (lTRABAJADOR.ClaveCompania.Trim = "009" Or lTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (lTRABAJADOR.CategoriaFactor.Trim = "S" And lCONCEPTOS("DNOM").Total >= 1) Then
                If lCONCEPTOS("58A").Capturado = True Then
                    lCONCEPTOS("58A").Total = lCONCEPTOS("58A").Cap1
                Else
                    '69 MENSUAL
                    If lANUALES("58A").AcumuladoMensual < 69 Then
                        ' Tops the month up to 69: with 40 already accumulated the Total is 29.
                        ' When the accumulation is 69 or more, the Total is not assigned and keeps
                        ' its earlier value.
                        lCONCEPTOS("58A").Total = 69 - lANUALES("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Same eligibility test as d_58A_SEGURO_VIDA_CROC_FIN_: company "009" or "012",
            ' category "S" and at least one DNOM day.
            If (lTRABAJADOR.ClaveCompania.Trim = "009" Or lTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (lTRABAJADOR.CategoriaFactor.Trim = "S" And lCONCEPTOS("DNOM").Total >= 1) Then
                If lCONCEPTOS("58B").Capturado = True Then
                    lCONCEPTOS("58B").Total = lCONCEPTOS("58B").Cap1
                Else
                    '5 MENSUAL
                    If lANUALES("58B").AcumuladoMensual < 5 Then
                        ' Same top-up rule with a monthly ceiling of 5: an accumulation of 3 gives
                        ' 2, and 5 or more leaves the Total as it was.
                        lCONCEPTOS("58B").Total = 5 - lANUALES("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Charged only when concept 56 has a nonzero Total; otherwise 66 is set to 0. In
            ' ProcesarCalculoFiniquito this method runs only when DVIG is above 0.
            If lCONCEPTOS("56").Total <> 0 Then
                If lCONCEPTOS("66").Capturado = True Then
                    If lCONCEPTOS("66").Cap1 <> 0 Then
                        lCONCEPTOS("66").Total = lCONCEPTOS("66").Cap1
                    ElseIf lCONCEPTOS("66").Cap2 <> 0 Then
                        lCONCEPTOS("66").Total = lCONCEPTOS("66").Cap2
                    ElseIf lCONCEPTOS("66").Cap3 <> 0 Then
                        lCONCEPTOS("66").Total = lCONCEPTOS("66").Cap3
                    Else
                        lCONCEPTOS("66").Total = lCONCEPTOS("66").Cap1
                    End If
                Else
                    'supresion si se pago en la corrida anterior
                    If lANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' The uncaptured charge is what remains of gPARAMS02.PolizaSeguroInfonavit
                        ' after the bimonthly accumulation: 15 configured and 10 accumulated give
                        ' 5, while 15 or more accumulated give 0.
                        lCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - lANUALES("66").AcumuladoBimestral
                    Else
                        lCONCEPTOS("66").Total = 0
                    End If
                End If
            Else
                lCONCEPTOS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("99").Capturado = True Then
                ' Only a captured 99 is set, from Cap1; otherwise its Total is kept.
                lCONCEPTOS("99").Total = lCONCEPTOS("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOFIN As CLS_PERIODO = mPERIODO
            Dim mDiasIncapacidades As Integer = 0
            ' Unless DINCAP is captured, counts absence rows of type 'I' in a date window.
            ' gPARAMS02.TipoCorteIncapacidades "A" selects the period's cut-off dates, and any
            ' other value selects its normal dates. Because the method is Overridable, a derived
            ' class may replace this rule.
            If lCONCEPTOS("DINCAP").Capturado = True Then
                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1
            Else
                Dim mFechaini As Date
                Dim mFechafin As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaini = mPERIODOFIN.FechaCorteInicial
                    mFechafin = mPERIODOFIN.FechaCorteFinal
                Else
                    mFechaini = mPERIODOFIN.FechaInicial
                    mFechafin = mPERIODOFIN.FechaFinal
                End If

                Dim dataRows() As DataRow
                Dim PreCaptura As String
                ' A worker whose last movement falls inside the window is counted only from
                ' FechaUltimoMov: with a window of the 1st to the 15th and FechaUltimoMov on the
                ' 10th, absences are counted from the 10th to the 15th.
                If lTRABAJADOR.FechaUltimoMov >= mFechaini And lTRABAJADOR.FechaUltimoMov <= mFechafin Then
                    mFechaini = lTRABAJADOR.FechaUltimoMov
                End If
                Dim IncapacidadesTrabajdor As DataTable = lTRABAJADOR.GetAusentismos
                If Not IncapacidadesTrabajdor Is Nothing Then
                    PreCaptura = "(fecha_ausentismo>=#" & Format(mFechaini, "MM/dd/yyyy") & "#) AND " _
                    & "(fecha_ausentismo<=#" & Format(mFechafin, "MM/dd/yyyy") & "#)" _
                    & " AND (tipo_ausentismo IN ('I'))"

                    ' Each matching row adds one day, so two rows with the same date count twice;
                    ' with no absences table the count is 0.
                    dataRows = IncapacidadesTrabajdor.Select(PreCaptura)
                    mDiasIncapacidades = dataRows.Length
                End If
                lCONCEPTOS("DINCAP").Total = mDiasIncapacidades
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOFIN As CLS_PERIODO = mPERIODO
            Dim mFaltasInjustificadas As Integer = 0
            ' Unless DIASF is captured, counts the gdtFALTAS rows whose cve146 equals the worker's
            ' trimmed Clave. Nothing is computed when gPARAMS02.PagoVigencia is not "NO", which
            ' leaves DIASF as it was.
            If lCONCEPTOS("DIASF").Capturado = True Then
                lCONCEPTOS("DIASF").Total = lCONCEPTOS("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim PreCaptura As String
                    Dim mFechaini As Date
                    Dim mFechafin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaini = mPERIODOFIN.FechaCorteInicial
                        mFechafin = mPERIODOFIN.FechaCorteFinal
                    Else
                        mFechaini = mPERIODOFIN.FechaInicial
                        mFechafin = mPERIODOFIN.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= mFechaini And lTRABAJADOR.FechaUltimoMov <= mFechafin Then
                        mFechaini = lTRABAJADOR.FechaUltimoMov
                    End If
                    PreCaptura = "(cve146='" & lTRABAJADOR.Clave.Trim & "')"
                    mFaltasInjustificadas = gdtFALTAS.Select(PreCaptura).Length
                    ' Workers of ClaveTipoNomina "1" are capped at 6, so 8 rows give 6. The count
                    ' is written to both Cap1 and Total.
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And mFaltasInjustificadas > 6 Then
                        mFaltasInjustificadas = 6
                    End If
                    lCONCEPTOS("DIASF").Cap1 = mFaltasInjustificadas
                    lCONCEPTOS("DIASF").Total = mFaltasInjustificadas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                       mPERIODO As CLS_PERIODO,
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                       mSALDOS As CLS_SALDOS_COLLECTION,
                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Try
            ' Sets DVIG from a manual Cap1, or from the worker's DiasTrabajados minus DVAC, so
            ' DVAC must be known first. When gPARAMS02.PagoConfianza is on, non-"SA" workers in an
            ' IsMesFin period are limited to 15 days. The limit applies once the period has 15 or
            ' more days and DiasTrabajados exceeds 15.
            lTRABAJADOR = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' SOLO SE PUEDE CAPTURAR MANUALMENTE BAJO AUTORIZACION DIRECTA DEL GERENTE DE NOMINAS
            If (lCONCEPTOS("DVIG").Cap1 <> 0 Or lCONCEPTOS("DVIG").Capturado = True) Then
                ' A nonzero Cap1 counts as manual even when Capturado is False.
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If (lTRABAJADOR.TipoTrabajador.Trim <> "SA" And lPERIODO.IsMesFin) Then
                        ' Example: DiasTrabajados 16 and DVAC 3 give 15 - 3 = 12 under the limit,
                        ' but 16 - 3 = 13 otherwise.
                        If (lPERIODO.Dias >= 15 And lTRABAJADOR.DiasTrabajados > 15) Then
                            lCONCEPTOS("DVIG").Total = 15 - lCONCEPTOS("DVAC").Total
                        Else
                            lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                        End If
                    Else 'SI EL EMPLEADO INGRESO DIARIO
                        lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                    End If
                Else
                    ' COMO TODOS LOS DEMAS SIN IMPORTAR SI INGRESO EN FECHA DE CORTE 
                    lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                End If
            End If
            ' Negative results, e.g. DVAC 5 with 3 days worked, are floored at 0.
            If lCONCEPTOS("DVIG").Total < 0 Then
                lCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off
            ' dates, stores the count in DAUS and subtracts it from DVIG, floored at 0. It
            ' therefore has to run after DVIG is set, and running it twice subtracts the absences
            ' twice.
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO


            Dim AusentismosTrabajdor As DataTable
            Dim dataRows() As DataRow
            Dim PreCaptura As String
            Dim cantidadausentismos As Integer


            Dim MesB As Integer
            MesB = CInt(lPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim AñoB As Integer = lPERIODO.FechaCorteFinal.Year.ToString
            If MesB <= 0 Then
                MesB = 12
                AñoB = AñoB - 1
            End If
            Dim FechaB As Date
            FechaB = CDate("23" & "/" & MesB & "/" & AñoB)

            Dim FechaH As Date = CDate("22" & "/" & lPERIODO.FechaCorteFinal.Month.ToString & "/" & lPERIODO.FechaCorteFinal.Year.ToString)

            AusentismosTrabajdor = lTRABAJADOR.GetAusentismos
            If Not AusentismosTrabajdor Is Nothing Then
                ' One row counts as one day. Without an absences table DAUS is 0 and DVIG is
                ' unchanged. Example: DVIG 15 and 3 matching rows give DAUS 3 and DVIG 12.
                PreCaptura = "(fecha_ausentismo>=#" & Format(lPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" _
                & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                dataRows = AusentismosTrabajdor.Select(PreCaptura)
                cantidadausentismos = dataRows.Length
            End If
            lCONCEPTOS("DAUS").Total = 0
            lCONCEPTOS("DAUS").Total = cantidadausentismos
            lCONCEPTOS("DVIG").Total -= lCONCEPTOS("DAUS").Total
            If lCONCEPTOS("DVIG").Total < 0 Then
                lCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Net pay is PERC - DEDU rounded to whole units. The cents removed go to REDO and are
            ' added to DEDU, so PERC - DEDU afterwards equals TOTA.
            lCONCEPTOS("TOTA").Total = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
            ' Math.Round without a mode rounds .5 to the even number. Example: PERC 10000.40 and
            ' DEDU 2000.00 give 8000.40, so TOTA is 8000, REDO 0.40 and DEDU 2000.40. A net of
            ' 8000.70 gives TOTA 8001 and REDO -0.30, which lowers DEDU.
            Dim mTOTALEF As Double = Math.Round(lCONCEPTOS("TOTA").Total, 0)
            Dim REDONDEO As Double = lCONCEPTOS("TOTA").Total - mTOTALEF
            REDONDEO = Math.Round(REDONDEO, 2)
            lCONCEPTOS("REDO").Total = REDONDEO
            lCONCEPTOS("TOTA").Total = mTOTALEF
            lCONCEPTOS("DEDU").Total += lCONCEPTOS("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Delegates to EXENTOS_INDEMNIZACION_G_ and only adds error reporting.
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function


#Region "FUNCIONES"

    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                LiqPrestamos As Boolean)

        ' Runs the calculation as a fixed sequence: the c_ day counts, the p_ amounts,
        ' fnAplicaPercepciones and the first PERC, EXEN and PGR1 totals. Then come
        ' fnAplicaSaldoSyDeducciones and the d_ routines, the provision routines, and finally PERC
        ' and DEDU again. Several steps read totals written by earlier ones, so moving a call can
        ' change results. Each routine defined in this class traps its own errors, so a failing
        ' step leaves its concepts partly set and the run goes on; the outer Catch reports only
        ' what escapes them.
        Try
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
            ' Only a period whose trimmed Categoria is "SEMANAL" computes SEPD, which
            ' p_45_ValesDespensa_FIN later adds to its day count.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_10_HORAS_EXTRAS_FIN adds to PGR1 rather than resetting it, so its share
            ' accumulates with whatever earlier steps put there.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, because it sets
            ' DVAC and may fill concept 21's Cap1 and Capturado, which decide the branch p_21
            ' takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_30_AguinaldoProporcion reads EX30 from mANUALES to reduce the remaining exemption.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' c_EXENTOS_INDEMNIZACION_ runs after concepts 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'UNA VEZ APLICADOS LOS CONCEPTOS ANTERIORES SE APLICAN LOS DEDUCTIVOS..
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' p_45_ValesDespensa_FIN reads DVIG, DNOM, SEPD and DPEND, so it must stay after the
            ' day-count calls; d_53_VALES_DESPENSA_FIN later copies its Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'ESTE CONCEPTO DEBE PROCESARSE AUNTES DEL AJUSTE DE SUELDOS 890
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' estos conceptos se aplicaran solo para cfdi
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only when DVIG is above 0.
            ' d_66 also needs concept 56's Total to be nonzero, so 56 comes first.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed a second time, after the deductions and provisions, and before DEDU
            ' and c_CHEQ_NOMINA_ELECTRONICA2_.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' FINIQUITO Y SDI NO APLICA

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
