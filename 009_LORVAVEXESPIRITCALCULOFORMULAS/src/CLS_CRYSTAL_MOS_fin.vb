' Computes the payroll concepts of a worker's final settlement by filling Total, Exento and
' Gravado on items of a concept collection keyed by code. Each amount comes either from captured
' values (Capturado, Cap1 to Cap3) or from worker, period, settlement and gPARAMS02 data.
' ProcesarCalculoFiniquito runs a fixed sequence over one shared collection: day counts first,
' then earnings, exempt and taxable totals, deductions and tax, provisions and final totals. Later
' steps read totals that earlier ones wrote (DVIG, DVAC, EX10, 42, 45, 40B), so the call order is
' part of the logic. Many earnings add their taxable share to PGR1 and their exempt share to an
' EX-prefixed concept, and each method catches its own exceptions and shows them in a message box.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' No method in the class sets a return value; every result is written into the concept items
''' reached through the arguments, so a later call sees what an earlier one left there. A captured
''' concept usually takes its amount from the first of Cap1, Cap2, Cap3 that is nonzero. A concept
''' that is neither captured nor derived keeps the Total it already had.
''' </summary>
Public Class CLS_CRYSTAL_MOS_fin
    Inherits CLS_CRYSTAL_MOS
    Dim OPERACION As String
#Region "DECLARACION DE CONCEPTOS DE PERCEPCIONES"
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Clearing 10, 11 and EX10 first means an uncaptured 10 or 11 ends at zero, and an
                ' uncaptured 10 takes nothing from the caps of 17 and 18. Concepts 17, 18, EX17
                ' and EX18 are not cleared here.
                .Item("10").Total = 0.0#
                .Item("11").Total = 0.0#
                .Item("EX10").Total = 0.0#
                Dim VecesDobleEx As Integer
                ' The multiplier for all three caps comes from 10's Cap1, whether or not 10 is
                ' captured: under 9 gives 1, and 9 or more gives 2. Example: Cap1 = 10 makes every
                ' cap twice as large.
                VecesDobleEx = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Cap1 (hours) and Cap2 (amount) are exclusive inputs; if both are nonzero or
                    ' both zero, Total keeps the 0 set above. Example: SueldoDiario 400 and Cap1 4
                    ' give 400 / 8 * 2 * 4 = 400.
                    If .Item("10").Cap1 <> 0.0# And .Item("10").Cap2 = 0.0# Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0.0# And .Item("10").Cap2 <> 0.0# Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    Dim _10 As Double
                    ' Cap = daily base (UMA_Diario when Exento_UMA, else SalarioMinimoDf) * 5 *
                    ' multiplier. Example: base 100 with multiplier 1 gives 500; the same cap
                    ' formula is used for 17 and 18.
                    _10 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesDobleEx
                    ' A worker earning at or below SalarioMinimoDf gets the full amount exempt,
                    ' with Gravado 0 and nothing added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is exempt up to the cap, and the rest goes to PGR1.
                        ' Example with cap 500: Total 400 gives Exento 200 and Gravado 200. Total
                        ' 1400 gives a half of 700, which is over 500, so Exento is 500, Gravado
                        ' 900, and PGR1 grows by 900.
                        If .Item("10").Total / 2 <= _10 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = _10
                            .Item("PGR1").Total += (.Item("10").Total - _10)
                            .Item("10").Exento = _10
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Concept 11 is paid at three times the hourly rate and is entirely taxable.
                ' Example: SueldoDiario 400 and Cap1 2 give 400 / 8 * 3 * 2 = 300, all added to
                ' PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0.0#
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Concept 17 is not reset at the start, so when not captured it keeps its incoming
                ' Total. EX17 likewise keeps its incoming value, which the cap test of 18 then
                ' reads.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0.0# And .Item("17").Cap2 = 0.0# Then
                        ' Day-based: each day in Cap1 pays two daily wages. Example: SueldoDiario
                        ' 400 and Cap1 1 give 800.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0.0# And .Item("17").Cap2 <> 0.0# Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim _17 As Double
                    _17 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesDobleEx
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The shared cap is reduced by what 10 already exempted. Example: cap 500,
                        ' EX10 200 and Total 800 give 400 + 200 = 600, which is over 500, so EX17
                        ' is 300, Gravado is 500, and PGR1 grows by 500.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= _17 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = _17 - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = _17 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0.0# And .Item("18").Cap2 = 0.0# Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0.0# And .Item("18").Cap2 <> 0.0# Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim _18 As Double
                    _18 = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * VecesDobleEx
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Same rule as 17, using the cap left after both EX10 and EX17. Example:
                        ' cap 500, EX10 200, EX17 200 and Total 400 give 200 + 400 = 600, which is
                        ' over 500, so EX18 is 100 and Gravado is 300.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= _18 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = _18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = _18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message names the procedure. Concepts after the failing step stay as they were,
            ' and ProcesarCalculoFiniquito carries on with its next call.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium: amount = count * SueldoDiario * gPARAMS02.PrimaDominical, exempt up to one
    ''' daily base per counted Sunday. A nonzero Cap2 is used as the count directly, while a Cap1
    ''' count first passes exclusion checks. The whole block is skipped when both counts are zero
    ''' and the concept is not captured.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0.0# Or .Item("19").Cap2 <> 0.0# Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0.0# Then
                        ' Cap2 skips the exclusion checks below. Example: Cap2 2, SueldoDiario 400
                        ' and PrimaDominical 0.25 give 200. With a base of 100 the exempt limit is
                        ' 2 * 100 = 200, which is not exceeded, so all 200 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim exento As Double
                        exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Only the excess over base * count is taxable and added to PGR1. Example:
                        ' Total 300 against a limit of 200 gives EX19 200 and Gravado 100.
                        If .Item("19").Total > exento * .Item("19").Cap2 Then
                            .Item("EX19").Total = exento * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - exento * .Item("19").Cap2)
                            .Item("19").Exento = exento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0.0# Then
                            ' InStr tests whether the trimmed worker type, department or position
                            ' code appears anywhere inside the parameter text, so a code also
                            ' matches when it is part of a longer code in that list. A match
                            ' clears Capturado and leaves without setting any amount.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                            ' Workers whose first or second rest day is "DOMINGO" are excluded the
                            ' same way; the comparison is made on the trimmed text.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same formula and exempt split as the Cap2 branch, with Cap1 as the
                            ' count of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim exento As Double
                            exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > exento * .Item("19").Cap1 Then
                                .Item("EX19").Total = exento * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - exento * .Item("19").Cap1)
                                .Item("19").Exento = exento * .Item("19").Cap1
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
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacations (20A). A captured value is paid as days * SueldoDiario or as the Cap2
    ''' amount. Otherwise, settlements other than F09 prorate the yearly entitlement over the days
    ''' since the last anniversary, while F09 takes a day count from a factor table by whole years.
    ''' Unless an exception interrupts it, every path ends by copying the 20A days to DVAC and, when
    ''' 21 is free, into 21's Cap1, which decides the route p_21_PRIMA_VACACIONAL_FIN_ takes.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        mTRAB = mTRABAJADOR : mCONC = mCONCEPTOS
        Try
            If mCONC.Item("20A").Capturado Then
                '----------------------------------------------------------------------------------
                If mCONC.Item("20A").Cap1 <> 0.0# Then
                    ' Cap1 counts days, and a Cap1 of 0 falls back to the Cap2 amount. The result
                    ' is fully taxable and added to PGR1.
                    mCONC.Item("20A").Total = mCONC.Item("20A").Cap1 * mTRAB.SueldoDiario
                Else
                    mCONC.Item("20A").Total = mCONC.Item("20A").Cap2
                End If
                mCONC.Item("PGR1").Total += mCONC.Item("20A").Total
                mCONC.Item("20A").Exento = 0.0#
                mCONC.Item("20A").Gravado = mCONC.Item("20A").Total - mCONC.Item("20A").Exento
                '----------------------------------------------------------------------------------
            Else
                ' Clearing 21 here lets the tail below seed 21 with the computed days; the
                ' captured branch above does not clear it.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    mCONCEPTOS.Item("21").Cap1 = 0.0#
                    mCONCEPTOS.Item("21").Capturado = False
                    '------------------------------------------------------------------------------
                    Dim prp As Double = 0.0#
                    Dim aniversario As Date
                    Dim dias As Integer
                    Dim pdiaria As Double
                    Dim diasprporc As Double
                    Dim pproporc As Double
                    Dim prima As Double
                    '--------------------------------------------------------------------------
                    'Sacar última fecha de ANIVERSARIO
                    aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    '-------------------------------------------------
                    If mFINIQUITO.FechaBaja < aniversario Then
                        ' The count must start at an anniversary on or before the leave date, so a
                        ' date after FechaBaja is moved back one year.
                        aniversario = DateAdd(DateInterval.Year, -1, aniversario)
                    End If

                    '--------------------
                    dias = DateDiff(DateInterval.Day, _
                        aniversario, mFINIQUITO.FechaBaja, _
                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    '-------------------------------------------------------------------
                    pdiaria = mTRAB.PrestacionVacaciones / 365.0#
                    ' Days are counted with both ends included. Example: PrestacionVacaciones 12
                    ' and 146 days give 12 / 365 * 146 = 4.8 days, and with SueldoDiario 400 that
                    ' pays 1920.
                    diasprporc = prp
                    diasprporc = diasprporc + (pdiaria * dias)
                    '----------------------------------------------------------------------
                    pproporc = diasprporc * mTRAB.SueldoDiario
                    prima = mCONCEPTOS.Item("20A").Total * (mTRAB.PrestacionPrimaVacacional / 100)
                    '-------------------------------------------------------------------------------
                    mCONC.Item("20A").Cap1 = diasprporc
                    mCONC.Item("20A").Total = pproporc
                    '---------------------------------------
                    mCONC.Item("PGR1").Total += pproporc
                    '------------------------------------------------------------------------------
                    mCONC.Item("20A").Exento = 0.0#
                    mCONC.Item("20A").Gravado = mCONC.Item("20A").Total - mCONC.Item("20A").Exento
                    '---------------------------------------------------------------------------
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS.Item("21").Cap1 = 0.0#
                    mCONCEPTOS.Item("21").Capturado = False
                    '-----------------------------------------------------------------
                    Dim Factor As Double = 0.0#
                    Dim dias As Integer
                    Dim anio As Integer
                    '--------------------------------------------------------
                    dias = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                    anio = dias \ 365
                    anio = Decimal.ToInt32(Decimal.Truncate(anio))
                    anio = IIf(anio <= 0, 1, anio)
                    '---------------
                    Dim tFact As Data.DataTable
                    Dim rFact As Data.DataRow
                    ' Only the first row's VACACIONES_DIF is used; DBNull is read as 0, and a
                    ' Nothing table leaves 0 days. A table with no rows makes Rows(0) raise, so
                    ' the tail that sets DVAC and 21 is skipped. Unlike the other branch, this
                    ' amount is not added to PGR1.
                    tFact = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anio) 'Buscar días de vacaciones proporcional
                    If Not tFact Is Nothing Then
                        rFact = tFact.Rows(0)
                        Factor = IIf(Not IsDBNull(rFact.Item("VACACIONES_DIF")), rFact.Item("VACACIONES_DIF"), 0)
                    End If
                    mCONC.Item("20A").Cap1 = Factor 'dias de vacaciones
                    mCONC.Item("20A").Total = Factor * mTRAB.SueldoDiario
                    mCONC.Item("20A").Exento = 0.0#
                    mCONC.Item("20A").Gravado = mCONC.Item("20A").Total - mCONC.Item("20A").Exento
                    '------------------------------------------------------------------------------------------
                End If
            End If

            ' DVAC receives the vacation days whichever branch ran. p_45A_ComplementoVales_FIN_
            ' counts DVAC among the days it pays.
            mCONCEPTOS.Item("DVAC").Total = mCONC.Item("20A").Cap1
            ' Seeding happens only when 21 has neither Cap3 nor Cap1 and is not captured. Setting
            ' Capturado True makes p_21_PRIMA_VACACIONAL_FIN_ take its captured route with these
            ' days.
            If mCONCEPTOS.Item("21").Cap3 = 0.0# And Not mCONCEPTOS.Item("21").Capturado Then
                If mCONCEPTOS.Item("21").Cap1 = 0.0# And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = mCONC.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the unused vacation balance as balance days * SueldoDiario, all taxable. A captured
    ''' Cap1 supplies the balance. Otherwise, when PagaVac is "SI", the first gdtVACACIONESSALDOS
    ''' row for the worker supplies balance, entitlement and duration. With neither, all three
    ''' values and the Total end at 0, and the amount is not added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim rVac() As Data.DataRow
                Dim saldo As Integer = 0
                Dim prestacion As Integer = 0
                Dim duracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' saldo is an Integer, so a fractional Cap1 is rounded on assignment, with
                    ' halves going to the even number: 2.5 becomes 2.
                    saldo = .Item("20B").Cap1
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    ' The filter matches CLAVE_TRABAJADOR exactly against the settlement's worker
                    ' key; if several rows match, only the first is used.
                    rVac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                    If rVac.Length > 0 Then
                        saldo = rVac(0).Item("SALDO")
                        prestacion = rVac(0).Item("PRESTACION")
                        duracion = rVac(0).Item("DURACION")
                        .Item("20B").Cap1 = saldo
                        .Item("20B").Cap2 = prestacion
                        .Item("20B").Cap3 = duracion
                        '-----------------------------------------------------------------------
                    End If
                End If
                ' These writes run on every path. A captured balance is written back as a whole
                ' number, and Cap2 and Cap3 are zeroed because prestacion and duracion stay 0
                ' unless the table supplied them.
                .Item("20B").Cap1 = saldo
                .Item("20B").Cap2 = prestacion
                .Item("20B").Cap3 = duracion
                ' Example: saldo 6 and SueldoDiario 400 give 2400, all of it Gravado.
                .Item("20B").Total = saldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0.0#
                .Item("20B").Gravado = .Item("20B").Total
                '------------------------------------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between two vacation-premium calculations: a captured 21, or one with Cap3 set, goes
    ''' to the captured routine, and anything else goes to the proportional one.
    ''' p_20A_VacacionesProporcion runs earlier and can set 21's Cap1 and Capturado, so it can
    ''' decide this choice.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0.0# Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------
    Public Function p_27_AYUDA_RENTA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0.0#
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional year-end bonus (30). Captured Cap1 or Cap2 are amounts, not days. Otherwise,
    ''' F09 settlements take a day count from a factor table by whole years, and the rest prorate
    ''' PrestacionAguinaldo over the days of the leave year less certain absences. The result is
    ''' then split against an exempt limit of 30 daily bases, less the exemption already taken this
    ''' year in EX30.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADOR
        Dim Exento As Double
        Try
            mCONC = mCONCEPTOS : mTRAB = mTRABAJADOR
            If mCONC.Item("30").Capturado Then
                If mCONC.Item("30").Cap1 <> 0.0# Then
                    mCONC.Item("30").Total = mCONC.Item("30").Cap1
                    '--------------------------------------------------------------------
                ElseIf mCONC.Item("30").Cap2 <> 0.0# Then
                    mCONC.Item("30").Total = mCONC.Item("30").Cap2
                    '--------------------------------------------------------------------
                Else
                    mCONC.Item("30").Total = 0.0#
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                    Dim aniversario As Date
                    Dim Factor As Double
                    Dim dias As Integer
                    Dim diasprporc As Double
                    Dim pproporc As Double
                    '-------------------------------------------------------
                    aniversario = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    ' The count starts on 1 January of the leave year, or on the hire date when
                    ' that is later. With the day and month both 1, the CDate text reads the same
                    ' in any culture.
                    If mFINIQUITO.FechaIngreso >= aniversario Then aniversario = mFINIQUITO.FechaIngreso
                    '-----------------------------------------------------------------------
                    Dim mAUSENTISMOS As Data.DataTable
                    Dim mCadenaSelect As String
                    Dim diasAusentes As Integer
                    '--------------------------------------------------------------
                    mAUSENTISMOS = mTRAB.GetAusentismos()
                    ' With no absence table, diasAusentes stays 0. The filter counts rows dated
                    ' inside the window, both ends included, whose type is F, P, X or S, and each
                    ' row counts as one day.
                    If Not mAUSENTISMOS Is Nothing Then
                        mCadenaSelect = "(fecha_ausentismo>=#" & Format(aniversario, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','P','X','S'))"
                        diasAusentes = mAUSENTISMOS.Select(mCadenaSelect).Length
                    End If
                    '------------------------------------------------
                    dias = DateDiff(DateInterval.Day, aniversario, _
                        mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    '------------------
                    dias = dias - diasAusentes
                    '---------------------------------------------------------------
                    Factor = mTRAB.PrestacionAguinaldo / 365.0#
                    ' Example: PrestacionAguinaldo 15, a leave date of 14 March in a non-leap year
                    ' (73 days from 1 January) and 3 absences give 70 days. That is 15 / 365 * 70
                    ' = 2.877 days, and SueldoDiario 400 gives about 1150.68.
                    diasprporc = Factor * dias
                    pproporc = diasprporc * mTRAB.SueldoDiario
                    '-----------------------------------------------------
                    mCONC.Item("30").Cap1 = Factor * dias
                    mCONC.Item("30").Total = pproporc
                    '--------------------------------
                ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                    ' Factor is an Integer, so a fractional AGUINALDO_DIF is rounded when stored.
                    ' As with vacations, a Nothing table gives 0 days and an empty one raises.
                    Dim Factor As Integer = 0
                    Dim dias As Integer
                    Dim anio As Integer
                    '----------------------------------------------------
                    dias = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                    ' Whole years, as for vacations, with a minimum of 1.
                    anio = dias \ 365
                    anio = Decimal.ToInt32(Decimal.Truncate(anio))
                    anio = IIf(anio <= 0, 1, anio)
                    Dim tFact As Data.DataTable
                    Dim rFact As Data.DataRow
                    tFact = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anio) 'Buscar días de aguinaldo
                    If Not tFact Is Nothing Then
                        rFact = tFact.Rows(0)
                        Factor = IIf(Not IsDBNull(rFact.Item("AGUINALDO_DIF")), rFact.Item("AGUINALDO_DIF"), 0)
                    End If
                    mCONC.Item("30").Cap1 = Factor 'dias de aguinaldo
                    mCONC.Item("30").Total = Factor * mTRAB.SueldoDiario
                    '-------------------------------------------------------------
                End If
            End If
            ' Exempt limit example: base 100 gives 3000, and with 1000 already exempt this year,
            ' 2000 remains. Total 2500 then gives Exento 2000 and Gravado 500. Once the year's
            ' exemption reaches 3000, the limit is 0 and the whole amount is taxable. Nothing here
            ' is added to PGR1.
            Exento = IIf(mCONC.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            Exento -= mANUALES.Item("EX30").AcumuladoAnual
            Exento = IIf(Exento < 0.0#, 0.0#, Exento)
            ' There are three cases: above a positive limit, within it, or no limit left. Because
            ' Exento is floored at 0 above, one of them always applies.
            If mCONC.Item("30").Total > Exento And Exento > 0.0# Then
                mCONC.Item("EX30").Total = Exento
                mCONC.Item("30").Exento = Exento
                mCONC.Item("30").Gravado = mCONC.Item("30").Total - mCONC.Item("30").Exento
            ElseIf mCONC.Item("30").Total <= Exento And Exento > 0.0# Then
                mCONC.Item("EX30").Total = mCONC.Item("30").Total
                mCONC.Item("30").Exento = mCONC.Item("30").Total
                mCONC.Item("30").Gravado = mCONC.Item("30").Total - mCONC.Item("30").Exento
            ElseIf Exento = 0.0# Then
                mCONC.Item("EX30").Total = 0.0#
                mCONC.Item("30").Exento = 0.0#
                mCONC.Item("30").Gravado = mCONC.Item("30").Total - mCONC.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity (32). A captured value, unless the settlement key is F05, is days * SueldoDiario
    ''' or a Cap2 or Cap3 amount. Otherwise the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias decides the amount, and Cap1 is
    ''' left holding the day count. Exempt and taxable parts are not set here;
    ''' ProcesarCalculoFiniquito calls c_EXENTOS_INDEMNIZACION_ after the 32 to 33 steps.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' With key F05, a captured concept still falls to the computed branch, where Cap3
                ' is the daily rate.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' Precedence when computed: a fixed amount first, then months at 30 days
                        ' each, then indemnity days, then seniority days. If all are zero, Total
                        ' and Cap1 keep their incoming values. Example: IndemnizacionMeses 3 and
                        ' SueldoDiario 400 give Cap1 90 and Total 36000.
                        If mFINIQUITO.AntiguedadMonto <> 0.0# Then
                            ' Cap1 is the amount converted back to days, so SueldoDiario must be
                            ' nonzero.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0# Then
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30.0)
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30.0) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0.0# Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0.0# Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' Same precedence with Cap3 in place of SueldoDiario, so Cap3 must already
                        ' hold the daily rate for key F05.
                        If mFINIQUITO.AntiguedadMonto <> 0.0# Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0# Then
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30.0)
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30.0) * .Cap3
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
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity of concept 32A. Anios comes from captured Cap1 (with Cap2 as Total), or else from
    ''' AntiguedadDias / 365, rounded up to the next whole year when the fraction is 0.49 or more.
    ''' For key F03, or a worker Antiguedad of 15 or more, Cap1 and Total are recomputed from Anios
    ''' even if captured. The result is fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Exento As Double
            Exento = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Anios As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                Anios = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                Anios = mFINIQUITO.AntiguedadDias
                Anios = Anios / 365
                ' Unlike p_33_PRIMA_ANTIGUEDAD_, a fraction below 0.49 is kept rather than
                ' truncated. Example: 1000 days gives 2.74, which becomes 3, while 900 days gives
                ' 2.47, which stays 2.47.
                If Anios - Decimal.ToDouble(Decimal.Truncate(Anios)) >= 0.49 Then
                    Anios = Decimal.ToDouble(Decimal.Truncate(Anios)) + 1
                Else
                    Anios = (mFINIQUITO.AntiguedadDias / 365)
                End If
            End If
            '----------------------------------------------------------------------------------------------
            If Anios > 0 Then
                ' Cap1 = Anios * Antiguedad * 365, and Total = SueldoDiario * Cap1. When both
                ' conditions hold, the second block writes the same values again. If neither
                ' holds, Total is the captured Cap2 or its incoming value.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = (Anios * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = (Anios * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                End If
            End If
            ' Setting Exento to 0 on every path makes the whole amount Gravado; it is not added to
            ' PGR1 here.
            mCONCEPTOS.Item("32A").Exento = 0.0#
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is the amount; if not captured, Total is left as it came. No exempt or
    ''' taxable split is set here.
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
    ''' Seniority premium (33), paid on a daily wage capped at twice the daily base (UMA_Diario when
    ''' AplicaUma is "SI", else SalarioMinimoDf). A captured Cap1 is a day count at the capped wage,
    ''' and Cap2 is an amount. Otherwise only key F03, or a worker Antiguedad of 15 or more,
    ''' produces an amount: capped wage * PrimaAntiguedad * rounded years. In any other case Total
    ''' keeps its incoming value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Exento As Double
            Exento = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0.0# Then
                    ' Example: base 100 caps the wage at 200. SueldoDiario 400 with Cap1 12 gives
                    ' 2400, while SueldoDiario 150 with Cap1 12 gives 1800.
                    If mTRABAJADOR.SueldoDiario > Exento * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Exento * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    '--------------------------------------------------------------------
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0.0# Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    '--------------------------------------------------------------------
                Else
                    mCONCEPTOS.Item("33").Total = 0.0#
                End If
            Else
                Dim Anios As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Anios = mFINIQUITO.Antiguedad
                    ' Years come from mFINIQUITO.Antiguedad: a fraction of 0.49 or more rounds up,
                    ' and anything less is truncated. Example: 4.6 gives 5, and 4.3 gives 4.
                    If Anios - Decimal.ToDouble(Decimal.Truncate(Anios)) >= 0.49 Then
                        Anios = Decimal.ToDouble(Decimal.Truncate(Anios)) + 1
                    Else
                        Anios = Decimal.ToDouble(Decimal.Truncate(Anios))
                    End If
                    '---------------------------------------
                    If mTRABAJADOR.SueldoDiario > Exento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = Exento * 2 * mFINIQUITO.PrimaAntiguedad * Anios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios
                    End If
                End If
                '----------------------------------------------------------------------------
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Anios = mFINIQUITO.Antiguedad
                    If Anios - Decimal.ToDouble(Decimal.Truncate(Anios)) >= 0.49 Then
                        Anios = Decimal.ToDouble(Decimal.Truncate(Anios)) + 1
                    Else
                        Anios = Decimal.ToDouble(Decimal.Truncate(Anios))
                    End If
                    '---------------------------------------
                    If mTRABAJADOR.SueldoDiario > Exento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = Exento * 2 * mFINIQUITO.PrimaAntiguedad * Anios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality award 40B: a captured Cap1 is the amount, and otherwise the incoming Total is
    ''' kept. The total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0.0#
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance award 41A: when captured, a Cap2 amount wins over Cap1, and the captured amount
    ''' is also copied to 53E. The total, captured or incoming, is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0.0# Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0#
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance award 41C is Cap1 days * SueldoDiario when captured. Example: Cap1 2 and
    ''' SueldoDiario 400 give 800, which 40B also absorbs.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' The 41C amount is added to concept 40B, whose own total
                    ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added to PGR1. PGR1 here gains
                    ' only 41C.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    ' Resetting 40B's split keeps its Gravado equal to its enlarged Total.
                    .Item("40B").Exento = 0.0#
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' This runs whether or not 41C is captured, so an uncaptured 41C still adds its
                ' incoming Total.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0#
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DECLARACION DE CONCEPTOS DE DEDUCCIONES"
    ''' <summary>
    ''' Employee savings-fund payout 44, fully exempt. When captured, it takes the first nonzero of
    ''' Cap1 to Cap3; otherwise it is the fund balance from mSALDOS entry 54 plus this run's 42
    ''' contribution. EX44 is assigned, not added to, so this must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                '--------------------------------------------------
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 entry, the incoming Total and Exento are kept and 42 is added
                    ' on top of them. Example: balance 5000 and a 42 of 300 give Total and Exento
                    ' of 5300.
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
    ''' Employer savings-fund payout 44A, built like 44 from entry 54A plus the same 42
    ''' contribution, and fully exempt. Its exemption is added to EX44, so EX44 ends as the sum of
    ''' both payouts only if 44 ran first.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    ' Accumulates on top of the value p_44_LiquidacionFondoAhorroTrabajador
                    ' assigned.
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
    ''' Grocery vouchers 45. Days paid come from DVIG or DNOM (DNOM when both are set), plus SEPD
    ''' and DPEND. A captured Cap1 is the amount and is fully exempt. Otherwise the amount is
    ''' SueldoDiario * days * a percentage chosen by worker type, exempt up to one daily base per
    ''' day paid. The amount is mirrored in 49, which carries the exempt split, and
    ''' d_53_VALES_DESPENSA_FIN later deducts 45.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mTRAB As CLS_TRABAJADORc
        Dim mDiaExento As Double
        Dim mDiaPago As Integer
        Try
            mPER = mPERIODO : mTRAB = mTRABAJADOR
            mCONC = mCONCEPTOS
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            ' When DVIG and DNOM are both zero, mDiaPago stays 0 before the additions below.
            If mCONC.Item("DVIG").Total <> 0.0# And mCONC.Item("DNOM").Total = 0.0# Then
                mDiaPago = CInt(mCONC.Item("DVIG").Total)
            ElseIf mCONC.Item("DVIG").Total = 0.0# And mCONC.Item("DNOM").Total <> 0.0# Then
                mDiaPago = CInt(mCONC.Item("DNOM").Total)
            ElseIf mCONC.Item("DVIG").Total <> 0.0# And mCONC.Item("DNOM").Total <> 0.0# Then
                mDiaPago = CInt(mCONC.Item("DNOM").Total)
            End If
            ' mDiaPago is an Integer, so the sum with SEPD and DPEND is rounded when stored.
            mDiaPago += (mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total)
            ' Multiplying by 30 and then dividing by 30 leaves one daily base per day paid.
            ' Example: base 100 and 15 days give an exempt limit of 1500.
            mDiaExento = IIf(mCONC.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.0#
            mDiaExento = (mDiaExento / 30.0#) * mDiaPago

            Dim dblTotalVales, dblValesDespensa, ExentoDespensa As Double
            dblTotalVales = 0.0#
            ' Clearing 45 first means a failure before its new value is set leaves it at 0 rather
            ' than at a stale amount.
            mCONC.Item("45").Total = dblTotalVales
            If mCONCEPTOS.Item("45").Capturado Then
                dblValesDespensa = mCONCEPTOS.Item("45").Cap1
                dblTotalVales = dblValesDespensa
                mCONC.Item("45").Total = dblTotalVales
                ' The captured amount is copied whole to 49 and EX49, with no limit applied.
                mCONC.Item("49").Total = mCONC.Item("45").Total
                mCONC.Item("EX49").Total = dblValesDespensa
                mCONC.Item("49").Exento = dblValesDespensa
                mCONC.Item("49").Gravado = mCONC.Item("49").Total - mCONC.Item("49").Exento
            Else
                Dim Porc450 As Double
                ' Worker types whose first letter is "S" use ValesDespensaSp, and all others use
                ' ValesDespensaCp. Example: SueldoDiario 400, 15 days and a rate of 0.1 give 600.
                If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porc450 = gPARAMS02.ValesDespensaSp
                    dblTotalVales = mTRAB.SueldoDiario * mDiaPago * Porc450
                Else
                    Porc450 = gPARAMS02.ValesDespensaCp
                    dblTotalVales = mTRAB.SueldoDiario * mDiaPago * Porc450
                End If
                mCONC.Item("45").Total = dblTotalVales

                ' The exempt part is the smaller of amount and limit. Example: 600 against 1500 is
                ' all exempt, while 2000 against 1500 gives Exento 1500 and Gravado 500 on 49.
                ExentoDespensa = IIf(mCONC.Item("45").Total <= mDiaExento, mCONC.Item("45").Total, mDiaExento)
                mCONC.Item("49").Total = mCONC.Item("45").Total
                mCONC.Item("EX49").Total = ExentoDespensa
                mCONC.Item("49").Exento = ExentoDespensa
                mCONC.Item("49").Gravado = mCONC.Item("49").Total - mCONC.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement 45A, fully taxable and added to PGR1. Total starts at 0, so only a
    ''' captured concept pays: either Cap2 as a fixed amount, or Cap1 prorated as a 30-day monthly
    ''' amount over the counted days, capped at 30 daily bases rounded to whole units. The counted
    ''' days are DVIG, DVAC, SEPD, DPEND and DIASO, less DAUS.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0.0#
                mTRABAJADOR.LoadKardexBasico()
                Dim Dias As Double, DiasAcumulados As Double
                Dim UltiDia As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim Exento As Double

                ' The day total relies on DVAC from p_20A_VacacionesProporcion and on DVIG and
                ' DAUS from the day-count steps, so those must run first.
                Dias = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)
                Dias = Dias - mCONCEPTOS.Item("DAUS").Total
                Dias = Dias + mCONCEPTOS.Item("DIASO").Total
                DiasAcumulados = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                DiasAcumulados = DiasAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
                DiasAcumulados = DiasAcumulados + mANUALES.Item("DIASO").AcumuladoMensual

                ' Example: base 100 gives a cap of 3000, and Cap1 3000 with 12 days gives 3000 /
                ' 30 * 12 = 1200, which is under the cap. A Cap2 amount is not capped.
                Exento = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                Exento = Math.Round(Exento, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0.0# Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * Dias
                        If .Item("45A").Total > Exento Then .Item("45A").Total = Exento
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0.0#
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-box payout 49Y: when captured, it takes the first nonzero Cap. Otherwise it takes
    ''' the balance of mSALDOS entry 64 when present, and failing that keeps the incoming Total. No
    ''' exempt split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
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
                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-box interest 49Z is set only when captured, from the first nonzero Cap; otherwise
    ''' Total is left as it came.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The settlement's tax step is handed entirely to CalculaISRFiniquitoIncisoC, together with
    ''' the AplicaPagoSubs flag from the settlement. Because the method is Overridable, a derived
    ''' class can replace the whole step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher deduction 53 is captured Cap1, or otherwise the 45 total from
    ''' p_45_ValesDespensa_FIN, floored at 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Savings-fund refund 54B is the two fund balances (54 and 54A), plus twice this run's 42
    ''' contribution, less what 54B already accumulated in the year. Example: balances of 5000 and
    ''' 5000, a 42 of 300 and 2000 accumulated give 8600. Only the presence of 54 is checked, so 54A
    ''' must also exist when 54 does; otherwise the read raises and the catch reports it.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FondoMensual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - FondoMensual
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues 58 are reset to 0 and then set from captured Cap1, or, when DVIG is nonzero, from
    ''' company rules. In all other cases they stay 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim Exento As Double = 0.0#
                Exento = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '--
                mCONCEPTOS.Item("58").Total = 0.0#
                If mCONCEPTOS.Item("58").Capturado Then
                    mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                ElseIf mCONCEPTOS.Item("DVIG").Total <> 0.0# Then
                    ' And binds tighter than Or, so this reads as (category S, a nonzero
                    ' CuotaSindicalMonto and a company outside the listed keys) or (company 005
                    ' with a branch other than 005). The second part applies without the category
                    ' or amount tests, and it pays the flat CuotaSindicalMonto.
                    If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0# And _
                        (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And _
                        .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And _
                        .ClaveCompania.Trim <> "006" And _
                        .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") Or _
                       (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim() <> "005") _
                        Then
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ' Listed companies in category S: 003 pays 3% of the daily wage per payroll
                    ' day (SueldoDiario 400 with DNOM 15 gives 180). 009 with payroll days tops up
                    ' to twice CuotaSindicalMonto, less what 58A accumulated this month. Other
                    ' listed companies keep 0.
                    ElseIf .CategoriaFactor.Trim = "S" Then
                        If .ClaveCompania.Trim = "003" Then
                            mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0.0# Then
                            mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Monthly charge 58A applies to companies 009 and 012 in category S with at least one payroll
    ''' day. It is captured Cap1, or otherwise the difference up to 69 against what has already
    ''' accumulated this month. Example: 40 accumulated gives 29, and at 69 or more Total is left as
    ''' it came. The leading dots refer to mTRABAJADOR, the innermost With; the outer two do not
    ''' affect them.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    If mANUALES.Item("58A").AcumuladoMensual < 69.0# Then
                                        mCONCEPTOS.Item("58A").Total = 69.0# - mANUALES.Item("58A").AcumuladoMensual
                                    End If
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
    ''' Same pattern as 58A with a monthly ceiling of 5: for example, 3 already accumulated gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim() = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    If mANUALES.Item("58B").AcumuladoMensual < 5.0# Then
                                        mCONCEPTOS.Item("58B").Total = 5.0# - mANUALES.Item("58B").AcumuladoMensual
                                    End If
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
    ''' Charge 66 applies only when 56 has a nonzero total, and is zeroed otherwise. When captured,
    ''' it takes the first nonzero Cap, falling back to Cap1, which is then 0. Otherwise it tops the
    ''' bimonthly accumulation up to PolizaSeguroInfonavit: a policy of 30 with 10 accumulated gives
    ''' 20, and nothing once the policy is reached. ProcesarCalculoFiniquito calls this only when
    ''' DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0.0# Then
                    If mCONCEPTOS.Item("66").Capturado Then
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
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0.0#
                        End If
                    End If
                Else
                    .Item("66").Total = 0.0#
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DECLARACION DE CONCEPTOS DE DIAS"
    ''' <summary>
    ''' Overdraft 99: a captured Cap1 is the amount; otherwise the incoming Total stays.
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
    ''' Counts incapacity days of type I. The window is the cut dates when TipoCorteIncapacidades is
    ''' "A", and the period dates otherwise, starting later at FechaUltimoMov when that date falls
    ''' inside it. Each matching absence row counts as one day, a captured Cap1 replaces the count,
    ''' and a missing absence table gives 0. Because the method is Overridable, a derived class can
    ''' change the rule.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim dtIncapacidades As Data.DataTable
                Dim strSelect As String
                Dim lngIncapacidadG As Integer = 0
                '------------------------------------------
                If mCONCEPTOS.Item("DINCAP").Capturado Then
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                Else
                    Dim _fecha_principio As Date
                    Dim _fecha_final As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        _fecha_principio = .FechaCorteInicial
                        _fecha_final = .FechaCorteFinal
                    Else
                        _fecha_principio = .FechaInicial
                        _fecha_final = .FechaFinal
                    End If
                    ' Moving the start to the last movement date drops absences recorded before
                    ' that date within the same window.
                    If mTRABAJADOR.FechaUltimoMov >= _fecha_principio And mTRABAJADOR.FechaUltimoMov <= _fecha_final Then
                        _fecha_principio = mTRABAJADOR.FechaUltimoMov
                    End If

                    'Contar los días de incapacidad que no son ni MATERNIDAD ni POR RIESGO DE TRABAJO
                    dtIncapacidades = mTRABAJADOR.GetAusentismos()
                    If dtIncapacidades IsNot Nothing Then
                        strSelect = "(fecha_ausentismo>=#" & Format(_fecha_principio, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(_fecha_final, "MM/dd/yyyy") & "#) AND " & _
                                    "(tipo_ausentismo IN ('I'))"

                        lngIncapacidadG = dtIncapacidades.Select(strSelect).Length
                    End If
                    mCONCEPTOS.Item("DINCAP").Total = lngIncapacidadG
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences DIASF: a captured Cap1 is used directly. Otherwise the days are counted
    ''' only when PagoVigencia is "NO", and for any other value Total is left as it came. The count
    ''' is the number of gdtFALTAS rows whose cve146 equals the trimmed worker key, capped at 6 for
    ''' payroll type "1", and it is written to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        '-----------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO : mTRAB = mTRABAJADOR : mCONC = mCONCEPTOS
            Dim DiasFaltas As Integer = 0
            If mCONC.Item("DIASF").Capturado Then
                mCONC.Item("DIASF").Total = mCONC.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mCadena As String
                    Dim _fecha_principio As Date
                    Dim _fecha_final As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _fecha_principio = mPER.FechaCorteInicial
                        _fecha_final = mPER.FechaCorteFinal
                    Else
                        _fecha_principio = mPER.FechaInicial
                        _fecha_final = mPER.FechaFinal
                    End If
                    If mTRAB.FechaUltimoMov >= _fecha_principio And mTRAB.FechaUltimoMov <= _fecha_final Then
                        _fecha_principio = mTRAB.FechaUltimoMov
                    End If

                    mCadena = "(cve146='" & mTRAB.Clave.Trim & "')"
                    DiasFaltas = gdtFALTAS.Select(mCadena).Length
                    If mTRAB.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                        DiasFaltas = 6
                    End If
                    '--
                    mCONC.Item("DIASF").Cap1 = DiasFaltas
                    mCONC.Item("DIASF").Total = DiasFaltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Days worked DVIG, net of vacation days; a captured value or a nonzero Cap1 wins. Otherwise
    ''' it is DiasTrabajados less DVAC. The exception is when PagoConfianza is set and a worker type
    ''' other than SA is in a month-end period of 15 days or more: then it is limited to 15 days
    ''' when DiasTrabajados exceeds 15. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0.0# Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    If mTRAB.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                        If mPERIODO.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                            ' Example: DiasTrabajados 16 and DVAC 3 give 15 - 3 = 12, while
                            ' DiasTrabajados 14 would give 14 - 3 = 11.
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                End If
                If .Item("DVIG").Total < 0.0# Then
                    .Item("DVIG").Total = 0.0#
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Absence days DAUS: counts absence rows in the cut window whose type is F, I, O, P, R, S or
    ''' PE, one day per row. It stores the count in DAUS and subtracts it from DVIG, flooring at 0.
    ''' Each call subtracts again, so DVIG must already be set, and repeated calls lower it further.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRAB As CLS_TRABAJADORc
        Dim CONC As CLS_COLLECTION_CONCEPTOS
        Dim PER As CLS_PERIODO
        Dim mAUSENTISMOS As Data.DataTable
        Dim mCadenaSelect As String
        Dim intDiasT, mDiaAnterior, mAnoAnterior As Integer
        Dim mFechaAnt, mFechaAct As Date

        Try
            TRAB = mTRABAJADOR : CONC = mCONCEPTOS : PER = mPERIODO
            mDiaAnterior = PER.FechaCorteFinal.Month.ToString - 1
            mAnoAnterior = PER.FechaCorteFinal.Year.ToString
            If mDiaAnterior <= 0 Then mDiaAnterior = 12 : mAnoAnterior -= 1
            mFechaAnt = "23/" & mDiaAnterior & "/" & mAnoAnterior
            mFechaAct = "22/" & PER.FechaCorteFinal.Month.ToString & "/" & PER.FechaCorteFinal.Year.ToString
            '---------------------------------------------------------------------------------------
            mAUSENTISMOS = TRAB.GetAusentismos()
            ' Without an absence table, intDiasT keeps its initial 0, so DVIG is unchanged.
            If Not mAUSENTISMOS Is Nothing Then
                mCadenaSelect = "(fecha_ausentismo>=#" & Format(PER.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                    "(fecha_ausentismo<=#" & Format(PER.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                    "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                intDiasT = mAUSENTISMOS.Select(mCadenaSelect).Length
            End If
            CONC.Item("DAUS").Total = 0.0#
            CONC.Item("DAUS").Total = intDiasT
            With CONC.Item("DVIG") : .Total -= CONC.Item("DAUS").Total
                If CONC.Item("DVIG").Total < 0.0# Then
                    CONC.Item("DVIG").Total = 0.0#
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
#End Region
#Region "DECLARACION DE CONCEPTOS DE TOTALES"
    ''' <summary>
    ''' Net pay: TOTA = PERC - DEDU, rounded to whole units with Math.Round's default, which sends
    ''' halves to the even number. The difference, rounded to cents, goes to REDO and is added to
    ''' DEDU so that PERC - DEDU equals the rounded TOTA. Example: PERC 10000.60 and DEDU 2000.00
    ''' give 8000.60, which rounds to 8001, so REDO is -0.40 and DEDU becomes 1999.60. A net of
    ''' 8000.50 becomes 8000, with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADOR
        Dim mPer As CLS_PERIODO
        Dim mConct As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR : mPer = mPERIODO : mConct = mCONCEPTOS
            With mConct
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                Dim ImporteTotal As Double
                Dim ImporteRedondeado As Double
                Dim Redondeo As Double
                ImporteTotal = .Item("TOTA").Total
                ImporteRedondeado = Math.Round(.Item("TOTA").Total, 0)
                Redondeo = (ImporteTotal - ImporteRedondeado)
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = ImporteRedondeado
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The exempt split for the indemnity concepts is handed to EXENTOS_INDEMNIZACION_G_.
    ''' ProcesarCalculoFiniquito calls this right after 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Runs the whole settlement for one worker over the shared collections in a fixed order. Day
    ''' concepts come first because earnings read DVIG, DNOM, DVAC, SEPD and DPEND. Earnings come
    ''' next, then the PERC, EXEN and PGR1 totals, then balances and deductions, tax, the remaining
    ''' deductions, provisions, and a final PERC, DEDU and CHEQ pass. LiqPrestamos reaches only
    ''' fnAplicaSaldoSyDeducciones, and the settlement supplies AplicaPagoSubs to the tax step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------------------------------------------------
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            '-------------------------------------------------------------------------------------
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' This call handles 10, 11, 17 and 18 together; the exempt caps of 17 and 18 depend on
            ' the EX10 set within the same call.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must run before the 21 step, because it can seed 21's Cap1 and Capturado, and
            ' before 45A, because it sets DVAC.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '------------------------------------
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '---------------------------------------------------------------
            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus reads the annual EX30 accumulation from mANUALES to reduce its
            ' exempt limit.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The 32 to 33 steps set totals only; their exempt split comes from the call that
            ' follows 33.
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' This runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ and adds to 40B.
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '--
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '--
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers 45 must run before d_53_VALES_DESPENSA_FIN, which deducts their total, and
            ' after the day steps that set DVIG, DNOM, SEPD and DPEND.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            '--
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            '--
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' With no worked days, the 56 and 66 steps are skipped, so those concepts are not
            ' computed in this run.
            If mCONCEPTOS.Item("DVIG").Total > 0.0# Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 66 depends on 56's total, so it must stay after the 56 step.
            If mCONCEPTOS.Item("DVIG").Total > 0.0# Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed a second time after deductions and provisions, followed by DEDU, so
            ' the cheque step sees current totals.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Each method defined in this class catches its own exceptions, so this handler mainly
            ' sees ones escaping other calls. An exception caught here skips every remaining call
            ' in the sequence.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
