' Settlement payroll formulas. Each method reads and writes items of a concept collection keyed by
' concept code, setting Total, Exento, Gravado and the capture fields Cap1 to Cap3, and several
' also add their taxable share to the PGR1 item. ProcesarCalculoFiniquito calls them in a fixed
' order together with the other steps: day counters first, then earnings, exempt and taxable
' totals, tax, deductions, provisions and the net amount. The steps pass results to each other
' only through that shared collection. For example, p_20A_VacacionesProporcion fills DVAC and
' seeds concept 21 before p_21_PRIMA_VACACIONAL_FIN_ reads it, and concept 42 must exist before
' the savings fund steps add it. Limits come from gPARAMS02, where a concept's Exento_UMA or
' AplicaUma flag picks UMA_Diario or SalarioMinimoDf as the daily reference. The formula methods
' catch their own exceptions and show them in a message box; only ProcesarCalculoFiniquito passes
' its error on after showing it.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

''' <summary>
''' The Overridable methods here (tax, incapacity days and unjustified absences) can be replaced in
''' a derived class while ProcesarCalculoFiniquito keeps calling them by name.
''' </summary>
Public Class CLS_CRYSTAL_SYTEFEN_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_SYTEFEN

    Private OPERACION As String

#Region "****************************[F I Q U I T O S ]****************************"

    ''' <summary>
    ''' Prices the overtime and worked-rest concepts 10, 11, 17 and 18 and splits each into an
    ''' exempt and a taxable part. Concepts 10, 17 and 18 share one exempt limit, so each one only
    ''' gets what the ones before it left, through EX10 and EX17. The order inside the method
    ''' therefore matters.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim sueldoexento As Double
        Dim mDIAS As Integer
        Try

            With mCONCEPTOS : Dim t As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are cleared here, so a second run does not double them.
                ' Concepts 17 and 18 keep their previous Total unless one of their Cap rules below
                ' sets a new one.
                .Item("10").Total = 0 : .Item("11").Total = 0 : .Item("EX10").Total = 0

                ' Concept 10's Cap1 decides how many weekly limits apply, and the same mDIAS is
                ' reused for 17 and 18. Cap1 of 6 gives 1; Cap1 of 12 gives 2.
                Select Case .Item("10").Cap1
                    Case Is < 9 : mDIAS = 1
                    Case Else : mDIAS = 2
                End Select
                ' Cap1 with no Cap2 prices Cap1 units at one eighth of the daily wage, doubled.
                ' Example: wage 400 and Cap1 3 give 400/8*2*3 = 300. Cap2 with no Cap1 is taken as
                ' a ready amount. If both are set, or both are zero, Total stays at the 0 set
                ' above.
                If .Item("10").Capturado Then
                    'Pago donde descansa un dia
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = t.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    'Pago  de horas extras
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    ' Exempt limit is the chosen daily reference times 5 times mDIAS. Example:
                    ' reference 100 and mDIAS 1 give 500.
                    sueldoexento = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mDIAS

                    ' A worker earning at or below the minimum gets the whole amount exempt and
                    ' nothing added to PGR1. The jump only lands at the start of the concept 11
                    ' block, which is where this If ends anyway.
                    If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'Suaeldo Igual al Minimo
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        GoTo eeHorasExtrasDobles
                    ElseIf (.Item("10").Total / 2) <= sueldoexento Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = sueldoexento
                        .Item("PGR1").Total += (.Item("10").Total - sueldoexento)
                        .Item("10").Exento = sueldoexento
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
eeHorasExtrasDobles:
                ' Concept 11 is priced at one eighth of the daily wage tripled per Cap1 unit and
                ' is fully taxable. Example: wage 400 and Cap1 2 give 400/8*3*2 = 300, all added
                ' to PGR1.
                If .Item("11").Capturado Then
                    'Pago donde descansa un dia
                    .Item("11").Total = t.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Unlike concept 10, Cap1 here counts whole days at twice the daily wage, not
                ' eighths. Example: wage 400 and Cap1 1 give 800.
                If .Item("17").Capturado Then
                    'Pago donde descansa un dia
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = t.SueldoDiario * 2 * .Item("17").Cap1
                    'Pago  de horas extras
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    ' Limit is recomputed with concept 17's own UMA flag but the mDIAS taken from
                    ' concept 10.
                    sueldoexento = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mDIAS

                    ' Minimum-wage workers get the whole of 17 exempt. The jump goes to the
                    ' concept 18 block, skipping the shared-limit test.
                    If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'Sueldo Igual al Minimo
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        GoTo eeTripleDiaTrabajado
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= sueldoexento Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = sueldoexento - .Item("EX10").Total
                        .Item("17").Exento = sueldoexento - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
eeTripleDiaTrabajado:
                ' Concept 18 follows the 17 rules, but the shared limit is reduced by both EX10
                ' and EX17, and its taxable part is added to PGR1.
                If .Item("18").Capturado Then
                    'Pago donde descansa un dia
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = t.SueldoDiario * 2 * .Item("18").Cap1
                    'Pago  de horas extras
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    sueldoexento = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mDIAS

                    If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'Sueldo inferior al minimo
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        GoTo eeDescansoTrabajado
                    ElseIf ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= sueldoexento Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = sueldoexento - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = sueldoexento - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
eeDescansoTrabajado:
            End With
        Catch ex As Exception
            ' Any failure, such as a missing concept code in the collection, ends the method with
            ' the concepts set so far left in place.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (concept 19). Cap2 Sundays are paid without checks; Cap1 Sundays are paid
    ''' only if the worker passes the exclusion lists. In both cases each Sunday is exempt up to one
    ''' daily reference amount.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim sueldoexento As Double
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Nothing captured and no counts means there is nothing to compute, so earlier
                ' values on 19 are left untouched.
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then Exit Function
                If .Item("19").Cap2 <> 0 Then
                    ' Sundays times daily wage times the PrimaDominical factor. Example: Cap2 2,
                    ' wage 400 and factor 0.25 give 200.
                    .Item("19").Total = .Item("19").Cap2 * t.SueldoDiario * gPARAMS02.PrimaDominical
                    sueldoexento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Exempt limit is one reference day per Sunday. Continuing the example,
                    ' reference 100 gives a limit of 200; a total of 200 is not above it, so it is
                    ' all exempt.
                    If .Item("19").Total > (sueldoexento * .Item("19").Cap2) Then
                        .Item("EX19").Total = sueldoexento * .Item("19").Cap2
                        .Item("PGR1").Total += (.Item("19").Total - (sueldoexento * .Item("19").Cap2))
                        .Item("19").Exento = sueldoexento * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                    'Pago  por Dia Jornada
                ElseIf .Item("19").Cap1 <> 0 Then
                    ' InStr returns the position of the worker's trimmed value inside the
                    ' parameter list, so any nonzero result means the value appears in that list.
                    ' An excluded worker loses Capturado, and the jump to the end leaves 19's
                    ' Total as it was.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, t.TipoTrabajador.Trim) <> 0 Then
                        .Item("19").Capturado = False : GoTo eePrimaDominical
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, t.ClaveDepartamento.Trim) <> 0 Then
                        .Item("19").Capturado = False : GoTo eePrimaDominical
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, t.ClavePuesto.Trim) <> 0 Then
                        .Item("19").Capturado = False : GoTo eePrimaDominical
                    ElseIf t.Descanso1.Trim = "DOMINGO" Or t.Descanso2.Trim = "DOMINGO" Then
                        .Item("19").Capturado = False : GoTo eePrimaDominical
                    End If
                    ' Same pricing and exempt split as the Cap2 route, using Cap1 as the Sunday
                    ' count.
                    .Item("19").Total = .Item("19").Cap1 * t.SueldoDiario * gPARAMS02.PrimaDominical
                    sueldoexento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("19").Total > (sueldoexento * .Item("19").Cap1) Then
                        .Item("EX19").Total = sueldoexento * .Item("19").Cap1
                        .Item("PGR1").Total += (.Item("19").Total - (sueldoexento * .Item("19").Cap1))
                        .Item("19").Exento = sueldoexento * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                Else
                    'Pago de Prima Dominical se Devenga
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' The label sits after End Try, so every exclusion jump leaves the method without running any more
' of this method's code.
eePrimaDominical:
    End Function
    ''' <summary>
    ''' Proportional vacation days (concept 20A). A captured value is used as is. Otherwise the days
    ''' are computed from the service since the last anniversary, or, for settlement key F09, taken
    ''' from a factor table by years of service. Either way the resulting days are copied to DVAC
    ''' and, when concept 21 is free, to 21's Cap1 for the vacation premium.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim t As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                ' Captured Cap1 is a day count priced at the daily wage; otherwise Cap2 is a ready
                ' amount. Both are fully taxable.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * t.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Clearing 21 here means the block at the end of the method will seed 21
                        ' with the newly computed days, unless 21's Cap3 is set.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        'FINIQUITOS
                        'Obtener la última fecha del Aniversario Laboral 
                        '-------------------------------------------------------------------------------
                        Dim mDiasAgregados As Integer
                        Dim mDiasRegresa As Double = 0
                        Dim mFechaInicioLaboral As Date
                        ' Obtiene la vacaciones anuales 
                        Dim mVacAnual, mDiasPrestaciones As Double
                        ' The day count starts at the anniversary date the helper returns. If the
                        ' leaving date falls before it, the count steps back one year to the
                        ' previous anniversary.
                        mFechaInicioLaboral = FNULTIMOANIVERSARIO(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mFechaInicioLaboral Then
                            mFechaInicioLaboral = DateAdd(DateInterval.Year, -1, mFechaInicioLaboral)
                        End If
                        ' Both ends are counted. Example: anniversary 1 March and leaving date 31
                        ' March give 31 days.
                        mDiasAgregados = DateDiff(DateInterval.Day, mFechaInicioLaboral, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1

                        'SACA VACACIONES POR FECHAS MANUALES
                        '-------------------------------------------------------------------------------
                        mVacAnual = (t.PrestacionVacaciones / 365)
                        mDiasPrestaciones = mDiasRegresa
                        mDiasRegresa += (mVacAnual * mDiasAgregados)
                        Dim mVacacTotal = (mDiasRegresa * t.SueldoDiario)
                        Dim mPrima = .Item("20A").Total * (t.PrestacionPrimaVacacional / 100)
                        '-------------------------------------------------------------------------------
                        .Item("20A").Cap1 = mDiasRegresa
                        .Item("20A").Total = mVacacTotal
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        'OBTIENE FACTOR (AÑOS TRABAJADOS DE LA PERSONA)
                        Dim mDiasTranscurridos As Integer
                        ' Both ends of the whole employment are counted, so the result can be
                        ' divided into whole years of service for the factor table lookup.
                        mDiasTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        ' Whole years of service: 1,000 days give 2. Anything under a year
                        ' gives 0, and the line below raises it to 1.
                        mDiasTranscurridos = mDiasTranscurridos \ 365
                        mDiasTranscurridos = Convert.ToInt32(Decimal.Truncate(mDiasTranscurridos))

                        mDiasTranscurridos = IIf(mDiasTranscurridos <= 0, 1, mDiasTranscurridos)
                        'CAPTURADO
                        Dim mDiasDiferentes, mSalario, mVacTotal As Double
                        mDiasDiferentes = 0
                        ' The table lookup uses company, the fixed keys "SAE" and "SA" and the
                        ' year count, and only its first row is read. A Nothing result leaves 0
                        ' days; an empty table raises an error on Rows(0), which is caught below.
                        Dim tblDiasDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTranscurridos)
                        If tblDiasDiferentes IsNot Nothing Then
                            With tblDiasDiferentes.Rows(0)
                                ' A DBNull in VACACIONES_DIF gives 0 days instead of an error.
                                mDiasDiferentes = IIf(IsDBNull(.Item("VACACIONES_DIF")) = False, .Item("VACACIONES_DIF"), 0)
                            End With
                        End If
                        'CONCEPTOS                  
                        mCONCEPTOS.Item("20A").Cap1 = mDiasDiferentes
                        mCONCEPTOS.Item("20A").Total = mDiasDiferentes * t.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                With mCONCEPTOS
                    ' DVAC receives the day count, not the amount. A 20A captured only as an
                    ' amount (Cap2) leaves DVAC at 0, which later lowers the day totals
                    ' p_45A_ComplementoVales_FIN_ builds from DVAC.
                    .Item("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 is seeded only when the user has not set it (no Cap3, not
                    ' captured, no Cap1). Setting Capturado to True makes
                    ' p_21_PRIMA_VACACIONAL_FIN_ take its captured route with these days.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1 : mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance (concept 20B) at the daily wage. The day count comes
    ''' from Cap1 when captured, otherwise from the worker's row in gdtVACACIONESSALDOS when the
    ''' settlement says PagaVac "SI".
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim mRows() As DataRow
                Dim mVac As Integer = 0
                Dim mPres As Integer = 0
                Dim mDur As Integer = 0
                If .Item("20B").Capturado Then
                    mVac = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays well formed. If there is no matching row the balance
                        ' stays 0.
                        mRows = gdtVACACIONESSALDOS.Select(("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'"))
                        If mRows.Length > 0 Then
                            ' The locals are Integer, so table values are converted with rounding
                            ' to the nearest whole number, halves going to the even number.
                            mVac = mRows(0).Item("SALDO")
                            mPres = mRows(0).Item("PRESTACION")
                            mDur = mRows(0).Item("DURACION")
                            .Item("20B").Cap1 = mVac
                            .Item("20B").Cap2 = mPres
                            .Item("20B").Cap3 = mDur
                        End If
                    End If
                End If
                ' Cap1 to Cap3 are rewritten from the locals on every path. In the captured path
                ' Cap2 and Cap3 become 0, and a captured Cap1 of 2.5 is stored back as 2.
                .Item("20B").Cap1 = mVac : .Item("20B").Cap2 = mPres : .Item("20B").Cap3 = mDur
                ' Fully taxable. Example: 5 days at 400 give 2,000.
                .Item("20B").Total = mVac * t.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR : Dim p As CLS_PERIODO = mPERIODO : Dim a As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Try

                ' A captured 21, or one with Cap3, takes the captured routine after Cap2 is loaded
                ' from the worker's f_pvaca value. p_20A_VacacionesProporcion usually marks 21
                ' captured before this runs, so the proportional routine is reached only when that
                ' seeding did not happen.
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = t.f_pvaca
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(t, p, mCONCEPTOS, a)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(t, p, mCONCEPTOS, a)
                End If
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Proportional Christmas bonus (concept 30), then its exempt share. The exempt part is limited
    ''' to 30 reference days a year, minus what EX30 already used this year, so earlier payments in
    ''' the year reduce it.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS : Dim t As CLS_TRABAJADOR = mTRABAJADOR
                If .Item("30").Capturado Then
                    'Dias Capturados
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = t.SueldoDiario * .Item("30").Cap1

                        'Monto Capturado
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else : .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        'Calcula los dias proporcios
                        Dim mDiasAgregados As Integer
                        Dim mFechaInicioLaboral As Date
                        ' The count starts on 1 January of the leaving year, or on the hire date
                        ' if the worker joined that year.
                        mFechaInicioLaboral = New Date(mFINIQUITO.FechaBaja.Year, 1, 1) 'Siempre se pagan los dias proporcioneles del año de la baja
                        If mFINIQUITO.FechaIngreso >= mFechaInicioLaboral Then mFechaInicioLaboral = mFINIQUITO.FechaIngreso

                        'Calcula las ausencias
                        Dim mTablaAusentismo As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mSelect As String
                        Dim mRowsAusencias As DataRow()
                        Dim mTotalAusencias As Integer
                        If Not mTablaAusentismo Is Nothing Then
                            ' DataTable.Select date literals go between # in month/day/year order.
                            ' Only absence types F, P, X and S inside the counted range reduce the
                            ' days.
                            mSelect = "(fecha_ausentismo>=#" & Format(mFechaInicioLaboral, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mTotalAusencias = mTablaAusentismo.Select(mSelect).Length
                        End If

                        ' Both ends are counted, minus absences. Example: counting from 1 January
                        ' to 30 June in a non-leap year gives 181 days; one absence leaves 180.
                        Dim mDiasTranscurridos As Integer = DateDiff(DateInterval.Day, mFechaInicioLaboral, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1 - mTotalAusencias
                        Dim mAgui As Double = (t.PrestacionAguinaldo / 365)

                        'Calcula el monto
                        Dim mDiasAgregados2 = mDiasTranscurridos
                        ' Yearly bonus days spread per calendar day. Continuing the example, 15
                        ' days a year give 15/365*180 = 7.397 days, and at 400 a day that is
                        ' 2,958.90.
                        Dim mAguiTotal = (mAgui * mDiasAgregados2 * t.SueldoDiario)

                        .Item("30").Cap1 = (mAgui * mDiasAgregados2)
                        .Item("30").Total = mAguiTotal
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'OBTIENE FACTOR (AÑOS TRABAJADOS DE LA PERSONA)
                        Dim mDiasTranscurridos As Integer
                        ' Same whole-year count as in p_20A_VacacionesProporcion, with anything
                        ' under a year raised to 1.
                        mDiasTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        mDiasTranscurridos = mDiasTranscurridos \ 365
                        mDiasTranscurridos = Convert.ToInt32(Decimal.Truncate(mDiasTranscurridos))
                        mDiasTranscurridos = IIf(mDiasTranscurridos <= 0, 1, mDiasTranscurridos)
                        'CAPTURADO
                        Dim mDiasDiferentes As Integer
                        Dim mSalario, mAguiTotal As Double
                        mDiasDiferentes = 0
                        Dim tblDiasDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTranscurridos)
                        If tblDiasDiferentes IsNot Nothing Then
                            With tblDiasDiferentes.Rows(0)
                                ' mDiasDiferentes is an Integer here, so a fractional
                                ' AGUINALDO_DIF is rounded before it is priced. DBNull gives 0.
                                mDiasDiferentes = IIf(IsDBNull(.Item("AGUINALDO_DIF")) = False, .Item("AGUINALDO_DIF"), 0)
                            End With
                        End If
                        'CONCEPTOS
                        .Item("30").Cap1 = mDiasDiferentes
                        .Item("30").Total = mDiasDiferentes * t.SueldoDiario
                    End If
                End If

                'Aplica Exentos de ingresos en  vigor
                Dim mIngresosAcumulados As Double = IIf(.Item("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))
                mIngresosAcumulados -= mANUALES.Item("EX30").AcumuladoAnual
                mIngresosAcumulados = IIf(mIngresosAcumulados < 0, 0, mIngresosAcumulados)
                ' A total up to the remaining limit is fully exempt.
                If .Item("30").Total > mIngresosAcumulados And mIngresosAcumulados > 0 Then
                    .Item("EX30").Total = mIngresosAcumulados
                    .Item("30").Exento = mIngresosAcumulados
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mIngresosAcumulados And mIngresosAcumulados > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mIngresosAcumulados = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Severance amount (concept 32). For every key except F05 it is priced at the worker's daily
    ''' wage. For F05 it is priced at the rate in 32's own Cap3, and in that case a captured Cap1 or
    ''' Cap2 is not used. The exempt split is left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                ElseIf (mFINIQUITO.ClaveFiniquito <> "F05") Then
                    ' Sources are tried in order: a fixed amount, then months at 30 days, then a
                    ' day count, then seniority days. The first nonzero one wins; with none, 32
                    ' keeps its prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is backed out as days from the fixed amount. Example: 36,000 at a
                        ' wage of 400 gives 90 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Example: 3 months give 90 days, and at a wage of 400 that is 36,000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses) * 30
                        .Total = ((mFINIQUITO.IndemnizacionMeses) * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Same source order as above, but each day is priced at Cap3, so Cap3 must
                    ' hold the rate before this runs.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses) * 30
                        .Total = ((mFINIQUITO.IndemnizacionMeses) * 30) * .Cap3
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
    ''' Severance of days per year of service (concept 32A). The years come from AntiguedadDias and
    ''' are rounded up at a fraction of 0.49 or more. A F03 settlement or a seniority of 15 or more
    ''' then replaces Cap1 and Total, even over captured values.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mSueldoMinimo As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDias As Double

            If mCONCEPTOS.Item("32A").Capturado Then
                mDias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mDias = mFINIQUITO.AntiguedadDias
                ' Example: 1,300 days are 3.56 years; the fraction 0.56 reaches 0.49, so the count
                ' becomes 4. 1,150 days give 3.15, which is kept as is.
                mDias = mDias / 365
                If mDias - Decimal.Truncate(mDias) >= 0.49 Then 'Por Aprobación del Ing 22/10/2011
                    mDias = Decimal.Truncate(mDias) + 1
                Else
                    mDias = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Both conditions are tested one after the other, so a F03 worker with seniority 15 or
            ' more gets the same assignment twice with the same result. With neither, a captured
            ' Cap2 stays as Total.
            If mDias > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then 'Finiquito por despido
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365) '365 dias del año
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365) '365 dias del año
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            ' The whole amount is taxable at this point; c_EXENTOS_INDEMNIZACION_ runs after this
            ' in the sequence.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 amount sets the retirement bonus; otherwise 32B keeps its
                ' prior Total.
                If .Item("32B").Capturado Then _
                    .Item("32B").Total = .Item("32B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium (concept 33). The daily base is capped at twice the daily reference.
    ''' Captured Cap1 days or a Cap2 amount are used; otherwise only a F03 settlement is priced from
    ''' the settlement's seniority and PrimaAntiguedad factor.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mSueldoMinimo As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS.Item("33")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' Example: reference 100 and wage 400 give a capped base of 200, so 12
                        ' captured days give 2,400.
                        If mTRABAJADOR.SueldoDiario > mSueldoMinimo * 2 Then
                            .Total = .Cap1 * (mSueldoMinimo * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim mDias As Double = mFINIQUITO.Antiguedad
                    If mTRABAJADOR.SueldoDiario > mSueldoMinimo * 2 Then
                        .Cap1 = mDias
                        ' Example: base 200, factor 12 and seniority 5 give 200*12*5 = 12,000.
                        ' Cap1 keeps the seniority, not the number of days paid.
                        .Total = (mSueldoMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mDias
                    Else
                        .Cap1 = mDias
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mDias
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, 40B keeps whatever Total an earlier step gave it. That Total
                ' is still added to PGR1 and marked fully taxable.
                If .Item("40B").Capturado Then _
                    .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0 : .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Cap2 takes priority over Cap1. The captured amount is also copied to 53E.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                ' Adds 41A's Total to PGR1 whether or not it was captured in this run, and treats
                ' it as fully taxable.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0 : .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    ' Cap1 days at the daily wage. The same amount also replaces 40B as fully
                    ' taxable, but only 41C's Total is added to PGR1 here.
                    .Item("41C").Total = .Item("41C").Cap1 * t.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0 : .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0 : .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employee savings fund payout (concept 44), all exempt. EX44 is assigned here, not added to,
    ''' so this step must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2 and Cap3 is the amount.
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
                    ' Balance 54 plus this run's concept 42 amount. Example: balance 5,000 and 42
                    ' of 250 give 5,250 exempt. If balance 54 is missing, 42 is added on top of
                    ' 44's previous Total.
                    If Not mSALDOS.Item("54") Is Nothing Then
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
    ''' Company savings fund payout (concept 44A), all exempt and added to the EX44 left by
    ''' p_44_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' Balance 54A plus the same concept 42 amount used for 44. Continuing the
                    ' earlier example, a 54A balance of 5,000 gives 5,250, and EX44 becomes
                    ' 10,500.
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
    ''' Grocery vouchers (concept 45) priced on paid days. The result is copied to 49, where it is
    ''' split into exempt and taxable parts against one daily reference per paid day.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim p As CLS_PERIODO = mPERIODO
        Dim t As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                Dim mDiasAusencias As Integer
                Dim mTrabVigente As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(t.Clave.Trim, p.Ejercicio, p.MesAcumula)
                Dim mTrabVigenteAtual As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(t.Clave.Trim, p.Ejercicio, p.MesAcumula)
                Dim DiasTra As Integer

                ' DNOM wins when it is nonzero; DVIG is used only when DNOM is 0. When both are 0,
                ' DiasTra stays 0.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiasTra = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasTra = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiasTra = .Item("DNOM").Total
                End If

                ' Seventh-day and pending days count as paid days. Example: DNOM 0, DVIG 10, SEPD
                ' 2 and DPEND 1 give 13.
                DiasTra = DiasTra + .Item("SEPD").Total + .Item("DPEND").Total
                Dim DiasLab As Integer

                ' Multiplying by 30 and then dividing by 30 leaves the reference times the paid
                ' days. Continuing the example, 100*13 = 1,300 is the exempt limit.
                Dim mPagaVales As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mPagaVales = (mPagaVales / 30) * DiasTra

                Dim mValesDespensa As Double = 0 : .Item("45").Total = mValesDespensa

                If .Item("45").Capturado Then
                    ' A captured Cap1 is treated as fully exempt, with no check against the
                    ' day-based limit.
                    mValesDespensa = .Item("45").Cap1 : .Item("45").Total = mValesDespensa
                    .Item("49").Total = .Item("45").Total

                    .Item("EX49").Total = mValesDespensa
                    .Item("49").Exento = mValesDespensa
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim mDiaValesDespensa As Double
                    ' Worker types starting with "S" use the ValesDespensaSp rate; all others use
                    ' ValesDespensaCp.
                    If Mid(t.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mDiaValesDespensa = gPARAMS02.ValesDespensaSp
                    Else
                        mDiaValesDespensa = gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: wage 400, 13 days and rate 0.1 give 520, which is under the 1,300
                    ' limit, so all of it is exempt.
                    mValesDespensa = t.SueldoDiario * DiasTra * mDiaValesDespensa
                    .Item("45").Total = mValesDespensa

                    Dim mValesExento As Double = IIf(.Item("45").Total <= mPagaVales, .Item("45").Total, mPagaVales)

                    .Item("49").Total = .Item("45").Total

                    .Item("EX49").Total = mValesExento
                    .Item("49").Exento = mValesExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_45_ValesDespensa_FIN " & t.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Voucher top-up (concept 45A). It is paid only when captured: either a Cap2 amount, or a Cap1
    ''' monthly figure spread over the period's days and capped at 30 reference days rounded to
    ''' whole units. The result is fully taxable and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDia As Double
            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR : Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES : Dim p As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0
                t.LoadKardexBasico()
                mDia = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
                Dim Propor As Double
                Dim ProporMen As Double
                Dim mVales As Double

                ' Period days: worked, vacation, seventh-day and pending days, minus absences,
                ' plus DIASO. Example: 10 + 2 + 2 + 1 - 1 + 0 = 14.
                Propor = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                Propor = Propor - .Item("DAUS").Total
                Propor = Propor + .Item("DIASO").Total

                ProporMen = (a.Item("DVIG").AcumuladoMensual + a.Item("DVAC").AcumuladoMensual + a.Item("SEPD").AcumuladoMensual + a.Item("DPEND").AcumuladoMensual)
                ProporMen = ProporMen - a.Item("DAUS").AcumuladoMensual
                ProporMen = ProporMen + a.Item("DIASO").AcumuladoMensual

                mVales = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mVales = System.Math.Round(mVales, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 1,500 over 14 days gives 1,500/30*14 = 700, under a cap of
                        ' 3,000 when the reference is 100.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * Propor
                        If .Item("45A").Total > mVales Then
                            .Item("45A").Total = mVales
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0 : .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured Cap1 is the savings box payout; otherwise balance 64 is used, and with no
            ' balance 49Y keeps its prior Total.
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                ' Interest on the savings box is set only from a captured Cap1.
                If .Capturado Then _
                    .Total = .Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    'Funcion Para Isr para FINIQUITO y Concepto.
    'Aplica en FINIQUITOS Y LIQUIDACIONES
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        ' The projection tax calculation receives the settlement's AplicaPagoSubs flag, so PGR1
        ' and the exempt totals must already be final when this is called.
        Try
            'Calcula el ISR para el FINIQUITO por el metodo de PROYECCION
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 wins; otherwise the deduction mirrors the voucher earning 45,
                ' with a negative 45 giving 0.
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

    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Interest already paid back this year under 54B is subtracted from the total
            ' returned.
            Dim mInteresAcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B") : Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2 and Cap3 is the amount.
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
                        ' Both fund balances plus twice this run's 42 amount (employee and company
                        ' share), minus the interest already paid this year. Example: 5,000 +
                        ' 5,000 + 500 - 200 = 10,300. Without balance 54, 54B keeps its prior
                        ' Total.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (c.Item("42").Total * 2) - mInteresAcumuladoAnual
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSueldoMinimo As Double
        Try

            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR
                ' Union dues (concept 58). Outside a capture, only workers with CategoriaFactor
                ' "S" and some DVIG days are charged: a fixed amount when the parameter is
                ' nonzero, otherwise 3% of the daily wage per paid day.
                mSueldoMinimo = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        If t.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then 'Cuota fija
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf t.CategoriaFactor.Trim = "S" Then 'Justificada y falta
                            ' Paid days are worked plus pending minus absences. Example: 10 + 2 -
                            ' 0 = 12 at a wage of 400 gives 400*0.03*12 = 144.
                            Dim mDIAS As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = t.SueldoDiario * 0.03 * mDIAS
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS : Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES : Dim t As CLS_TRABAJADORc = mTRABAJADOR
                ' Applies only to companies "009" and "012" and to "S" workers with at least one
                ' DNOM day; all others keep 58A as it was.
                If t.ClaveCompania.Trim = "009" Or t.ClaveCompania.Trim = "012" Then
                    If t.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then  'Se activa sobre la nomina de planta
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1

                        ElseIf a.Item("58A").AcumuladoMensual < 69 Then 'Aplica el Monto mensual * 4.- Fallas y faltas
                            .Item("58A").Total = 69 - a.Item("58A").AcumuladoMensual
                        End If
                    Else
                        'Si no maneja el 4.- Nomenclatura solamente lo que capturó el Usuario se cobra
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES : Dim t As CLS_TRABAJADORc = mTRABAJADOR
                ' Same company and worker filter as 58A, with a monthly ceiling of 5.
                If t.ClaveCompania.Trim = "009" Or t.ClaveCompania.Trim = "012" Then
                    If t.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then    'Se activa sobre la nomina de planta
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1

                        ElseIf a.Item("58B").AcumuladoMensual < 5 Then 'Aplica el Monto mensual * 4.- Fallas y faltas
                            .Item("58B").Total = 5 - a.Item("58B").AcumuladoMensual
                        End If
                    Else
                        'Si no maneja el 4.- Nomenclatura solamente lo que capturó el Usuario se cobra
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim a As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The housing insurance is charged only when the housing credit deduction 56 is
                ' nonzero, so this must run after 56 is computed.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        'Obtiene el remanente de la cuota mensual pagada en el historial y sueldo - la cuota seguro cred infonavit;
                        If a.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - a.Item("66").AcumuladoBimestral : Exit Function
                        Else
                            .Item("66").Total = 0 : Exit Function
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

    'Dias Para un trabajdo de Extraordinarios
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Counts incapacity days (type I) in the period for DINCAP unless a value is captured.
            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR : Dim p As CLS_PERIODO = mPERIODO
                Dim mInicial As Date
                Dim mFinal As Date
                Dim mTablaAusentismos As DataTable
                Dim mSelectAusentismos As String
                Dim mTotalAusentismos As Integer = 0

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    'Toma las fechas del corte
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mInicial = p.FechaCorteInicial
                        mFinal = p.FechaCorteFinal
                    Else
                        mInicial = p.FechaInicial
                        mFinal = p.FechaFinal
                    End If
                    ' A worker whose last movement falls inside the range is counted only from
                    ' that date, so days before it are not counted.
                    If t.FechaUltimoMov >= mInicial And t.FechaUltimoMov <= mFinal Then
                        mInicial = t.FechaUltimoMov
                    End If

                    'Toma los dias de Faltas
                    mTablaAusentismos = t.GetAusentismos
                    If Not mTablaAusentismos Is Nothing Then
                        mSelectAusentismos = "(fecha_ausentismo>=#" & Format(mInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        mTotalAusentismos = mTablaAusentismos.Select(mSelectAusentismos).Length
                    End If
                    .Item("DINCAP").Total = mTotalAusentismos
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    'Dias Para un trabajdo de Extraordinarios FINIQUITOS
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasFaltas As Integer = 0
        Try
            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR : Dim p As CLS_PERIODO = mPERIODO
                Dim mInicial As Date
                Dim mFinal As Date

                ' A captured count wins. Otherwise days are counted only when PagoVigencia is
                ' "NO"; with any other value DIASF keeps its prior Total.
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mSelectAusentismos As String

                    'Toma las fechas del corte
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mInicial = p.FechaCorteInicial
                        mFinal = p.FechaCorteFinal
                    Else
                        mInicial = p.FechaInicial
                        mFinal = p.FechaFinal
                    End If

                    If t.FechaUltimoMov >= mInicial And t.FechaUltimoMov <= mFinal Then
                        mInicial = t.FechaUltimoMov
                    End If

                    'Toma los dias de Faltas
                    mSelectAusentismos = "(cve146='" & Replace(t.Clave.Trim, "'", "''") & "')"
                    mDiasFaltas = gdtFALTAS.Select(mSelectAusentismos).Length
                    ' Workers with ClaveTipoNomina "1" are capped at 6 days. Example: 8 rows give
                    ' 6.
                    If t.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then mDiasFaltas = 6 'La falta corre la 2 semana

                    .Item("DIASF").Cap1 = mDiasFaltas
                    .Item("DIASF").Total = mDiasFaltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim t As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim p As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' A nonzero Cap1, or a capture, sets the worked days directly.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' With PagoConfianza on, workers whose type is not "SA" get at most 15 days at
                    ' the month-end period when both the period and their worked days pass 15.
                    ' Example: 16 days worked and 2 on vacation give 15 - 2 = 13.
                    If gPARAMS02.PagoConfianza Then
                        If t.TipoTrabajador.Trim <> "SA" And p.IsMesFin = True Then
                            If p.Dias >= 15 And t.DiasTrabajados > 15 Then    'Por Corte Forzados
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = t.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = t.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = t.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                ' Vacation days can exceed the days worked, so the result is floored at 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFecha As Date
        Dim mFecha2 As Date
        Dim mTablaAusentismo As DataTable
        Dim mSelect As String
        Dim mRowsAusencias As DataRow()
        Dim mTotalAusentismos As Integer
        Try
            ' Counts absences in the period's cut range and takes them off DVIG, so DVIG must
            ' already be set when this runs.
            With mCONCEPTOS : Dim t As CLS_TRABAJADORc = mTRABAJADOR : Dim p As CLS_PERIODO = mPERIODO
                Dim mMes As Integer = CType(p.FechaCorteFinal.Month.ToString, Integer) - 1
                Dim mAño As Integer = CType(p.FechaCorteFinal.Year.ToString, Integer)

                If mMes <= 0 Then
                    mMes = 12
                    mAño = mAño - 1
                End If
                mFecha = New Date(mAño, mMes, 23)
                mFecha2 = New Date(p.FechaCorteFinal.Year, p.FechaCorteFinal.Month, 22)
                mTablaAusentismo = t.GetAusentismos

                If Not mTablaAusentismo Is Nothing Then
                    ' Absence types F, I, O, P, R, S and PE inside the cut range count; with no
                    ' absence table the count is 0.
                    mSelect = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    mRowsAusencias = mTablaAusentismo.Select(mSelect)
                    mTotalAusentismos = mRowsAusencias.Length
                End If
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = mTotalAusentismos
                ' Example: DVIG 13 and 2 absences give 11. More absences than days floor DVIG at
                ' 0.
                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is rounded to whole units, and the rounding difference is booked in REDO
                ' and added to DEDU so that PERC minus DEDU still equals TOTA.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round rounds halves to the even number. Example: 8,800.40 gives 8,800 with
                ' REDO 0.40; 8,801.50 gives 8,802 with REDO -0.50, which lowers DEDU.
                Dim mEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedondeo As Double = .Item("TOTA").Total - mEntero
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mEntero
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Runs after concepts 32, 32A, 32B and 33 in the sequence, so it sees their final
            ' totals.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The settlement sequence. The day counters go first because every amount below reads
    ''' DVIG, DVAC, DNOM, DAUS, SEPD or DPEND. Each step shown in this class catches its own
    ''' error and shows a message, so a failing step leaves its concepts partly set and the
    ''' sequence goes on. An error a step passes on (as p_42_FondoAhorro does) stops the
    ''' steps that follow and is passed on to CLS_FINIQUITO, which then saves nothing of the run.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            'LLAMADA A FUNCIONES PREPARATIVAS PARA EL CALCULO =============================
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
            ' Seventh-day counting applies only to periods of category "SEMANAL"; other periods
            ' leave SEPD as it was.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'PROCESO DE CALCULO ====================================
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
            Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation days must come before concept 21, because this step fills DVAC and seeds
            ' 21's Cap1 for p_21_PRIMA_VACACIONAL_FIN_.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after the vacation steps and before the severance steps; its exempt share uses
            ' the yearly EX30 accumulations in mANUALES.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 must be computed before both savings fund payouts, since each of them
            ' adds 42's Total.
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Employee fund before company fund, because the employee step sets EX44 and the
            ' company step adds to it.
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The vouchers fill concept 49 before the social welfare step reads it.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings are totalled here, before tax, and again near the end after provisions and
            ' deductions are final.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PGR1 is completed before the tax step, which depends on it.
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit deduction is skipped when no days were worked.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Also needs worked days, and must follow d_56_CreditoInfonavit because it reads
                ' concept 56.
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The net amount and the final check run last, after both totals have been recomputed.
            Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Passes the error on after showing it, so the caller sees the failure as well.
            Throw
        End Try
    End Sub
End Class
