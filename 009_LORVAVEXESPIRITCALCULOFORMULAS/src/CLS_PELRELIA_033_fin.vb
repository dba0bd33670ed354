' Computes a worker's settlement on leaving. ProcesarCalculoFiniquito runs the day counters first,
' then the earnings, then the perception, exempt and taxable totals, income tax, deductions,
' provisions and final sums. Each step therefore sees the Total, Cap1 to Cap3, Exento and Gravado
' values that earlier steps left. Several earnings add their taxable share to the running PGR1
' total and store their exempt share in a matching EX code, and later exempt limits subtract what
' those EX codes already hold. Limits and rates come from the global gPARAMS02, and some steps
' read the global tables gdtVACACIONESSALDOS and gdtFALTAS.
Imports LORVAVEX.ESPIRIT.calculo.modelo
Imports LORVAVEX.ESPIRIT.calculo.conceptos
Imports LORVAVEX.ESPIRIT.calculo.deducciones
Imports LORVAVEX.ESPIRIT.calculo.percepciones
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Espirit_INVERT.Esp_singleton
Imports procnasa.libg
Imports minetracore.applog
Imports Espirit_INVERT.Esp_jornada_cero

''' <summary>
''' Settlement variant of CLS_PELRELIA_033. Every method reads and writes concept totals in
''' mCONCEPTOS by concept code. Each method catches its own exceptions and shows a message box,
''' so a failure leaves that concept half-set and the calling sequence keeps going with the next
''' step.
''' </summary>
Public Class CLS_PELRELIA_033_fin : Inherits CLS_PELRELIA_033
    Dim OPERACION As String
    ''' <summary>
    ''' Prices four overtime concepts and splits each one into exempt and taxable parts. Concept 10
    ''' is paid at double the hourly rate, 11 at triple, and 17 and 18 at double the daily wage. One
    ''' exempt allowance is shared in the order 10, 17, 18, and each later concept only gets what
    ''' EX10 and EX17 left, so this order must not change. Only 10, 11 and EX10 are zeroed on entry.
    ''' When not captured, 17, 18, EX17 and EX18 keep their earlier values, and the 18 allowance
    ''' reads EX17 as it stands.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim wDTRA As CLS_TRABAJADOR = mTRABAJADOR
                ' Zeroing here means an uncaptured 10 or 11 ends at zero, and EX10 starts at zero
                ' before the 17 and 18 allowances subtract it.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim wTopeHoras As Integer
                ' The allowance multiplier depends only on concept 10's Cap1 and is reused for 17
                ' and 18. Cap1 of 6 gives 1, and 9 or more gives 2, which doubles the allowance.
                wTopeHoras = IIf(.Item("10").Cap1 < 9, 1, 2) '(30/04/2018) Según restricción 200
                Dim wTopeExento As Double
                If .Item("10").Capturado Then
                    ' Cap1 holds hours and Cap2 a fixed amount, and only the one that is set on
                    ' its own is used. With both set or both zero, the total stays at the zero
                    ' given above.
                    If (.Item("10").Cap1 <> 0 And Not (.Item("10").Cap2 <> 0)) Then
                        ' The hourly rate is the daily wage over 8 hours, doubled. Example:
                        ' SueldoDiario 400 and Cap1 5 give 400 / 8 × 2 × 5 = 500.
                        .Item("10").Total = wDTRA.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If Not (.Item("10").Cap1 <> 0) And (.Item("10").Cap2 <> 0) Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The allowance is the daily base times 5 times the multiplier. The base is
                    ' UMA_Diario when Exento_UMA is set, otherwise SalarioMinimoDf. Example: base
                    ' 100 with multiplier 1 gives 500, and with multiplier 2 gives 1,000.
                    wTopeExento = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * wTopeHoras
                    '23/02/2016
                    'REDISEÑO DEL CONCEPTO POR PAGO DOBLE Y TRIPLE

                    If wDTRA.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below SalarioMinimoDf the whole amount is exempt, the taxable part
                        ' is zero, and nothing is added to PGR1.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        'ejemplo por extras "doble/triple"
                        If ((.Item("10").Total / 2) <= wTopeExento) Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = wTopeExento
                            .Item("PGR1").Total += .Item("10").Total - wTopeExento
                            .Item("10").Exento = wTopeExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If


                If .Item("11").Capturado Then
                    ' The triple rate uses only Cap1 hours, and Cap2 is ignored for concept 11.
                    ' Example: SueldoDiario 400 and 4 hours give 50 × 3 × 4 = 600, all taxable and
                    ' all added to PGR1.
                    .Item("11").Total = wDTRA.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0 'CERO
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    If (.Item("17").Cap1 <> 0 And Not (.Item("17").Cap2 <> 0)) Then

                        ' Here Cap1 counts days, not hours, and the full daily wage is doubled.
                        ' Example: SueldoDiario 400 and Cap1 1 give 800.
                        .Item("17").Total = wDTRA.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If (Not .Item("17").Cap1 <> 0 And (.Item("17").Cap2 <> 0)) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The allowance is rebuilt from concept 17's own Exento_UMA flag but still
                    ' uses the multiplier taken from concept 10.
                    wTopeExento = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * wTopeHoras
                    If wDTRA.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        'Ejemplo por extras
                        If ((.Item("17").Total / 2) + .Item("EX10").Total <= wTopeExento) Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = wTopeExento - .Item("EX10").Total
                            ' PGR1 receives the total minus the exempt part just stored in EX17,
                            ' which is the same amount that becomes Gravado below.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = wTopeExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And Not .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = wDTRA.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If Not .Item("18").Cap1 <> 0 And (.Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    wTopeExento = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * wTopeHoras
                    If wDTRA.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'ejemplo por extras "doble/triple"
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= wTopeExento) Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = wTopeExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = wTopeExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the Sunday premium for concept 19 from a count of Sundays and splits it into
    ''' exempt and taxable parts. The exempt allowance is one daily base per Sunday. Cap2 is checked
    ''' first and is paid with no exclusion checks. Cap1 is paid only after the worker passes the
    ''' type, department, position and rest-day checks. With Capturado set but both Cap1 and Cap2
    ''' zero, nothing is computed and Total keeps its earlier value.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        Dim wTopeExento As Double
                        If (.Item("19").Cap2 <> 0) Then
                            ' The premium per Sunday is the daily wage times the PrimaDominical
                            ' rate. Example: Cap2 2, SueldoDiario 400 and rate 0.25 give 2 × 400 ×
                            ' 0.25 = 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            wTopeExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The allowance is one daily base per Sunday. Example: base 100 and 2
                            ' Sundays give 200, and a total of 200 is not above it, so all of it
                            ' is exempt. With SueldoDiario 1,000 the total is 500, so EX19 = 200
                            ' and 300 goes to PGR1.
                            If (.Item("19").Total > wTopeExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = wTopeExento * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - wTopeExento * .Item("19").Cap2)
                                .Item("19").Exento = wTopeExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' This applies to the Cap1 path only. Each exclusion below clears
                        ' Capturado and jumps to SALIR, so Total, EX19, Exento and Gravado stay as
                        ' they were.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Entries are matched wrapped in commas, as in p_19_PRIMA_DOMINICAL_,
                            ' so each list must begin and end with a comma.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                GoTo salir
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                GoTo salir
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                GoTo salir
                            End If
                            'Se agrega condicional para checar cuando paga prima dominical según el horario del trabajador 27/10/2014
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                ' A worker whose first or second rest day reads DOMINGO after
                                ' trimming is excluded in the same way as the lists above.
                                .Item("19").Capturado = False
                                GoTo salir
                            End If
                            ' Uses the same formula and allowance as the Cap2 path, with Cap1 as
                            ' the Sunday count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            wTopeExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If (.Item("19").Total > wTopeExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = wTopeExento * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - wTopeExento * .Item("19").Cap1)
                                .Item("19").Exento = wTopeExento * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Target of the GoTo jumps above. VB labels ignore case, so GoTo salir lands here, outside the Try
' block, and the method returns with no message.
SALIR:
    End Function

    ''' <summary>
    ''' Sets concept 20A, the vacation days owed in proportion to time worked, and passes those days
    ''' on to DVAC and to concept 21. A captured value is taken as days (Cap1) or as an amount
    ''' (Cap2). Otherwise, settlement type F09 looks the days up in a table by whole years of
    ''' service, and every other type prorates the yearly vacation days over the days since the last
    ''' anniversary. The day count finally seeds concept 21, so p_21_PRIMA_VACACIONAL_FIN_, which
    ''' runs later in the chain, takes its captured branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("20A")
                Dim FechaIngreso As Date
                Dim mDias As Integer
                Dim PropVacas As Double
                Dim AcumDias As Double
                ''verificar que no exista capturado
                If .Capturado Then
                    If .Cap1 <> 0 Then  'dias
                        ' Cap1 is taken as days and Cap2 as a ready amount. Either way the whole
                        ' total is taxable and added to PGR1.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else  'monto
                        .Total = .Cap2
                    End If
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Concept 21 is cleared first, so the copy at the end of this method fills
                        ' it from the days computed here, unless its Cap3 is non-zero.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim AcumVacas As Double
                        Dim TotalVacas As Double
                        Dim FacPrimaVac As Double
                        'obtener la fecha de aniversario mas proxima
                        FechaIngreso = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        'obtener dias trabajados del ultimo aniversario a la fecha de baja
                        If mFINIQUITO.FechaBaja < FechaIngreso Then
                            ' If the leaving date falls before the anniversary date returned,
                            ' counting starts one year earlier.
                            FechaIngreso = DateAdd(DateInterval.Year, -1, FechaIngreso)
                        End If
                        ' Both ends count. Example: an anniversary and a leaving date nine days
                        ' apart give 10 days.
                        mDias = DateDiff(DateInterval.Day, FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        'obtener proporcion de vacaciones conforme a los dias trabajados
                        PropVacas = mTRABAJADOR.PrestacionVacaciones / 365
                        'acumular las vacaciones
                        AcumDias = 0
                        ' Days owed are the yearly vacation days times the share of the year
                        ' worked. Example: PrestacionVacaciones 12 and 146 days give 12 / 365 ×
                        ' 146 = 4.8 days, and with SueldoDiario 400, TotalVacas is 1,920.
                        AcumDias += PropVacas * mDias
                        'obtener el monto del periodo
                        TotalVacas = AcumDias * mTRABAJADOR.SueldoDiario
                        AcumVacas = .Total
                        'Prima sobre los dias de vacaciones
                        FacPrimaVac = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        'asignar al concepto

                        .Cap1 = AcumDias
                        .Total = TotalVacas
                        mCONCEPTOS.Item("PGR1").Total += TotalVacas
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        ' Whole years of service are the inclusive days divided by 365 with
                        ' integer division, at least 1. Example: 800 days give 2, and 200 days
                        ' give 0, which is raised to 1.
                        mDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mDias = mDias \ 365  'años completos
                        mDias = Convert.ToInt32(Decimal.Truncate(mDias))
                        mDias = IIf(mDias <= 0, 1, mDias)

                        AcumDias = 0
                        ' Looks up the days for those years through FactoresDiferentes, using the
                        ' company key and the fixed codes SAE and SA.
                        Dim tbl_aux As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDias)
                        If tbl_aux IsNot Nothing AndAlso tbl_aux.Rows.Count > 0 Then
                            ' Only the first row is read. An empty table gives zero days.
                            Dim Row As DataRow = tbl_aux.Rows(0)
                            AcumDias = IIf(Not IsDBNull(Row("VACACIONES_DIF")), Row("VACACIONES_DIF"), 0)
                        End If

                        .Cap1 = AcumDias
                        ' Unlike the other two branches, this amount is not added to PGR1.
                        .Total = AcumDias * mTRABAJADOR.SueldoDiario
                        .Exento = 0
                        .Gravado = .Total - .Exento

                    End If
                End If
                ' DVAC receives the days in Cap1, whichever branch set them.
                ' p_45A_ComplementoVales_FIN_ later adds DVAC into its own day count.
                mCONCEPTOS.Item("DVAC").Total = .Cap1
                ' The days are copied into concept 21 only when it has no Cap3, no Cap1 and is not
                ' captured. The copy then marks it captured.
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the remaining vacation balance as concept 20B: days times the daily wage, all
    ''' taxable and not added to PGR1. Captured days come from Cap1. Otherwise, when the
    ''' settlement's PagaVac is SI, the first row for the worker in gdtVACACIONESSALDOS gives the
    ''' balance, entitlement and duration, which are stored in Cap1 to Cap3. With no matching row,
    ''' or with PagaVac not SI, every value ends at zero.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim drs() As DataRow
                ' These are Integer, so fractional values from the row or from Cap1 are rounded on
                ' assignment, with halves going to the even number: a SALDO of 4.5 becomes 4 and
                ' 5.5 becomes 6.
                Dim gDIAS As Integer = 0
                Dim gPRESTACION As Integer = 0
                Dim gVACACIONES_DURACION As Integer = 0
                If .Item("20B").Capturado Then
                    gDIAS = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Matches the worker key as text inside single quotes, and only the first
                        ' matching row is used.
                        drs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If drs.Length > 0 Then
                            gDIAS = drs(0).Item("SALDO")
                            gPRESTACION = drs(0).Item("PRESTACION")
                            gVACACIONES_DURACION = drs(0).Item("DURACION")
                            .Item("20B").Cap1 = gDIAS
                            .Item("20B").Cap2 = gPRESTACION
                            .Item("20B").Cap3 = gVACACIONES_DURACION
                        End If
                    End If
                End If
                ' Written on every path. On the captured path this sets Cap2 and Cap3 to zero and
                ' stores Cap1's rounded value.
                .Item("20B").Cap1 = gDIAS
                .Item("20B").Cap2 = gPRESTACION
                .Item("20B").Cap3 = gVACACIONES_DURACION
                ' Example: 6 days and SueldoDiario 400 give 2,400, all of it taxable.
                .Item("20B").Total = gDIAS * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how concept 21 is computed from its Capturado flag. p_20A_VacacionesProporcion may
    ''' have set that flag just before, when it copied the proportional vacation days into Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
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
    ''' Sets the year-end bonus concept 30 and splits it against the remaining yearly exempt
    ''' allowance. A captured value is an amount: Cap1 first, then Cap2. Uncaptured, type F09 takes
    ''' days from a table by whole years of service. Every other type prorates the yearly bonus days
    ''' over the days worked this calendar year up to leaving, minus some absences. The exempt part
    ''' is then limited by what EX30 has already used this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("30").Capturado Then
                        If (.Item("30").Cap1 <> 0) Then
                            ' Here Cap1 is an amount, not days, unlike the uncaptured branches,
                            ' where Cap1 receives days.
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf (.Item("30").Cap2 <> 0) Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else
                        Dim mDias As Integer
                        Dim PropAguinaldo As Double
                        Dim AcumDias As Integer
                        Dim AcumAguinaldo As Double
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            Dim FechaInicioAno As Date
                            Dim Ausentismos As DataTable
                            Dim ExpresionFiltro As String
                            Dim dias_ausentismo As Integer
                            ' The year comes from the leaving date. "01/01" reads the same as
                            ' day/month or month/day.
                            FechaInicioAno = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            ' Someone hired during the leaving year counts from the hire date
                            ' instead.
                            If mFINIQUITO.FechaIngreso >= FechaInicioAno Then
                                FechaInicioAno = mFINIQUITO.FechaIngreso
                            End If
                            Ausentismos = mTRABAJADOR.GetAusentismos
                            If Ausentismos IsNot Nothing Then
                                ' Dates go month first inside # marks, which is the form DataTable
                                ' filter expressions read. Only absence types F, P, X and S reduce
                                ' the bonus days.
                                ExpresionFiltro = "(fecha_ausentismo>=#" & Format(FechaInicioAno, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                ' Counts matching rows, so two rows with the same date count
                                ' twice. With no absence table the count stays at zero.
                                dias_ausentismo = Ausentismos.Select(ExpresionFiltro).Length
                            End If
                            ' Example: 90 inclusive days with 5 absences give 85.
                            ' PrestacionAguinaldo 15 then gives 15 / 365 × 85 ≈ 3.49 days, and
                            ' SueldoDiario 400 makes about 1,397.26.
                            mDias = DateDiff(DateInterval.Day, FechaInicioAno, mFINIQUITO.FechaBaja) + 1 - dias_ausentismo
                            PropAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                            AcumDias = mDias
                            AcumAguinaldo = PropAguinaldo * AcumDias * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap1 = PropAguinaldo * AcumDias
                            .Item("30").Total = AcumAguinaldo

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            ' Uses the same whole-years rule as p_20A_VacacionesProporcion:
                            ' inclusive days \ 365, at least 1.
                            mDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mDias = mDias \ 365  'años completos
                            mDias = Convert.ToInt32(Decimal.Truncate(mDias))
                            mDias = IIf(mDias <= 0, 1, mDias)

                            AcumDias = 0
                            Dim tbl_aux As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDias)
                            If tbl_aux IsNot Nothing AndAlso tbl_aux.Rows.Count > 0 Then
                                Dim Row As DataRow = tbl_aux.Rows(0)
                                ' AcumDias is Integer, so a fractional AGUINALDO_DIF is rounded on
                                ' assignment, with halves going to even: 7.5 becomes 8 and 6.5
                                ' becomes 6. A null field gives 0.
                                AcumDias = IIf(Not IsDBNull(Row("AGUINALDO_DIF")), Row("AGUINALDO_DIF"), 0)
                            End If
                            .Item("30").Cap1 = AcumDias
                            .Item("30").Total = AcumDias * mTRABAJADOR.SueldoDiario

                        End If
                    End If
                    ' The yearly allowance is 30 daily bases minus what EX30 has already
                    ' accumulated this year, never below zero. Example: base 100 gives 3,000, and
                    ' 1,000 already used leaves 2,000.
                    Dim Aguinaldo_Exento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    Aguinaldo_Exento -= mANUALES.Item("EX30").AcumuladoAnual
                    Aguinaldo_Exento = IIf(Aguinaldo_Exento < 0, 0, Aguinaldo_Exento)
                    ' Example with 2,000 left: a total of 2,500 gives 2,000 exempt and 500
                    ' taxable, and a total of 1,500 is all exempt. A total exactly equal to what
                    ' is left matches none of the branches and leaves EX30, Exento and Gravado
                    ' unchanged.
                    If .Item("30").Total > Aguinaldo_Exento And Aguinaldo_Exento > 0 Then
                        .Item("EX30").Total = Aguinaldo_Exento
                        .Item("30").Exento = Aguinaldo_Exento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total < Aguinaldo_Exento And Aguinaldo_Exento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf Aguinaldo_Exento = 0 Then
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
    ''' Sets the indemnity concept 32 in days (Cap1) and amount (Total). Exento and Gravado are not
    ''' set here; the chain runs c_EXENTOS_INDEMNIZACION_ after all the leaving payments. Captured
    ''' values apply unless the settlement type is F05. Otherwise the settlement's own figures are
    ''' tried in order: a fixed amount, months, days, then seniority days. For F05 the daily rate
    ''' comes from Cap3 instead of the daily wage. If none of the figures is non-zero, Cap1 and
    ''' Total keep their earlier values.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And Not (mFINIQUITO.ClaveFiniquito = "F05") Then
                    If .Cap1 <> 0 Then
                        ' The first non-zero capture wins: Cap1 as days at the daily wage, or Cap2
                        ' or Cap3 as ready amounts.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not (mFINIQUITO.ClaveFiniquito = "F05") Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is turned back into days for Cap1. Example: 36,000
                            ' with SueldoDiario 400 gives 90 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            '14/04/2015
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30D
                            ' The days are IndemnizacionMeses × 30. Example: 3 months gives
                            ' 90 days.
                            .Total = mFINIQUITO.IndemnizacionMeses * 30D * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Days are the amount over the Cap3 rate. Example: 45,000 with Cap3
                            ' 500 gives 90 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            '14/04/2015
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30D
                            .Total = mFINIQUITO.IndemnizacionMeses * 30D * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            ' Example: 90 days at a Cap3 rate of 500 give 45,000.
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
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
    ''' Sets concept 32A from years of service. A capture gives the years in Cap1 and the amount in
    ''' Cap2. Otherwise the years are the settlement's AntiguedadDias over 365. They round up to the
    ''' next whole year when the fraction is 0.49 or more, and keep their fraction when it is less.
    ''' When those years are above zero, the amount is recomputed for settlement type F03 and for a
    ''' worker with Antiguedad of 15 or more, even over a captured amount. All of it is taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO)
        Try
            Dim upValue As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim aux As Double
            If mCONCEPTOS.Item("32A").Capturado Then

                aux = mCONCEPTOS.Item("32A").Cap1

                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2

            Else
                aux = mFINIQUITO.AntiguedadDias
                aux = aux / 365
                ' Example: 1,280 days are 3.507 years, with fraction 0.507, so they become 4.
                ' 1,100 days are 3.014 years, which stays 3.014.
                If (aux - Convert.ToDouble(Decimal.Truncate(aux))) >= 0.49 Then
                    aux = Decimal.Truncate(aux) + 1
                Else
                    aux = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            If aux > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'FINIQUITO X MUTUO ACUERDO
                    'SE PAGA POR TODOS LOS DIAS TRABAJADOS

                    mCONCEPTOS.Item("32A").Cap1 = aux * (mTRABAJADOR.Antiguedad * 365)
                    ' Cap1 above is the years times Antiguedad in days, and Total is that count at
                    ' the daily wage. Example: 4 years and Antiguedad 4 give 4 × 1,460 = 5,840,
                    ' times SueldoDiario.
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
                ' Applies on its own or after the F03 block, and when both hold it writes the same
                ' Cap1 and Total again. When neither holds, Total keeps the captured Cap2 or its
                ' earlier value.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = aux * (mTRABAJADOR.Antiguedad * 365)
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
    ''' A captured Cap1 becomes concept 32B's amount; otherwise Total is untouched. No exempt or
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
    ''' Sets the seniority premium concept 33, limiting the daily wage used to twice upValue.
    ''' upValue is UMA_Diario when AplicaUma is SI, otherwise SalarioMinimoDf. A captured Cap1 is
    ''' days at that limited wage, and Cap2 is a ready amount. Uncaptured, the premium is computed
    ''' for type F03 and for workers with Antiguedad of 15 or more, as limited wage ×
    ''' PrimaAntiguedad days × whole years rounded at 0.49. In other uncaptured cases Total keeps
    ''' its earlier value. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO)
        Try
            Dim upValue As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS.Item("33")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        'Se agrega validacion para que el tope de la prima de antiguedad sea 2 UMAS
                        If mTRABAJADOR.SueldoDiario > (upValue * 2) Then
                            .Total = .Cap1 * (upValue * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    Dim pantiguedad As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        pantiguedad = mFINIQUITO.Antiguedad
                        ' Years round up when the fraction is 0.49 or more and are truncated
                        ' otherwise: 7.6 becomes 8 and 7.48 becomes 7.
                        If (pantiguedad - Convert.ToDouble(Decimal.Truncate(pantiguedad))) >= 0.49 Then
                            pantiguedad = Decimal.Truncate(pantiguedad) + 1
                        Else
                            pantiguedad = Decimal.Truncate(pantiguedad)
                        End If
                        'Se agrega validacion para que el tope de la prima de antiguedad sea 2 UMAS
                        If mTRABAJADOR.SueldoDiario > (upValue * 2) Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: upValue 100, SueldoDiario 400, PrimaAntiguedad 12 and 8
                            ' years give 200 × 12 × 8 = 19,200, and Cap1 keeps the 12 days per
                            ' year.
                            .Total = (upValue * 2) * mFINIQUITO.PrimaAntiguedad * pantiguedad
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * pantiguedad
                        End If

                    End If

                    ' The condition reads the worker's Antiguedad, while the years in the formula
                    ' come from the settlement's Antiguedad. For F03 workers with 15 or more, this
                    ' repeats the same result.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        pantiguedad = mFINIQUITO.Antiguedad
                        If (pantiguedad - Convert.ToDouble(Decimal.Truncate(pantiguedad))) >= 0.49 Then
                            pantiguedad = Decimal.Truncate(pantiguedad) + 1
                        Else
                            pantiguedad = Decimal.Truncate(pantiguedad)
                        End If

                        'Se agrega validacion para que el tope de la prima de antiguedad sea 2 UMAS
                        If mTRABAJADOR.SueldoDiario > (upValue * 2) Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = (upValue * 2) * mFINIQUITO.PrimaAntiguedad * pantiguedad
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * pantiguedad
                        End If

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 sets concept 40B. Whatever Total it then holds, captured or left by earlier
    ''' steps, is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, concept 41A takes Cap2 first, then Cap1, and copies the same amount to 53E.
    ''' The resulting Total, captured or not, is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured 41C is Cap1 days at the daily wage, and the same amount replaces 40B's Total. Its
    ''' own total is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        ' The chain runs this after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already
                        ' added 40B's earlier total to PGR1, so the new 40B value is not added
                        ' there again.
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
    ''' Pays out the worker's savings fund as concept 44, all of it exempt, and sets EX44 to that
    ''' exempt amount. A capture gives the first non-zero of Cap1 to Cap3. Otherwise the total is
    ''' the 54 balance plus this period's concept 42 total. EX44 is assigned here and only added to
    ''' by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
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
                    'se asigna SALDO + FONDO DEL MES
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total '(09/01/2015) QUITAMOS SALDO * 2 XQ YA NO ES NECESARIO POR CIERRE DE NOMINA QUINCENAL Y YA ACUMULA DE UNA VEZ EL MES CON FONDO A LA EMPRESA * 2
                    .Exento += mCONCEPTOS.Item("42").Total '(09/01/2015) QUITAMOS SALDO * 2 XQ YA NO ES NECESARIO POR CIERRE DE NOMINA QUINCENAL Y YA ACUMULA DE UNA VEZ EL MES CON FONDO A LA EMPRESA * 2
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using the
    ''' 54A balance. EX44 is increased instead of replaced, so it ends as the sum of both exempt
    ''' amounts. Example: 3,250 from 44 and 3,250 from 44A leave EX44 at 6,500.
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
                    'se asigna SALDO + FONDO DEL MES
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total '(09/01/2015) QUITAMOS SALDO * 2 XQ YA NO ES NECESARIO POR CIERRE DE NOMINA QUINCENAL Y YA ACUMULA DE UNA VEZ EL MES CON FONDO A LA EMPRESA * 2
                    .Exento += mCONCEPTOS.Item("42").Total '(09/01/2015) QUITAMOS SALDO * 2 XQ YA NO ES NECESARIO POR CIERRE DE NOMINA QUINCENAL Y YA ACUMULA DE UNA VEZ EL MES CON FONDO A LA EMPRESA * 2
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher concept 45 and mirrors it in 49 with an exempt and taxable split. The day
    ''' count comes from DVIG or DNOM, plus SEPD and DPEND, and the exempt limit is one daily base
    ''' per day. Uncaptured, the amount is a rate times the daily wage times those days, and the
    ''' rate depends on the worker type's first letter. d_53_VALES_DESPENSA_FIN later reads 45's
    ''' total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    .GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    .GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    Dim mDias As Integer
                    Dim wComp As Double
                    With mCONCEPTOS
                        ' DNOM is used whenever it is non-zero, DVIG only when DNOM is zero, and
                        ' both zero give 0 days. mDias is Integer, so fractional day totals are
                        ' rounded, with halves going to even.
                        If Not (.Item("DVIG").Total = 0) And .Item("DNOM").Total = 0 Then
                            mDias = .Item("DVIG").Total

                        ElseIf .Item("DVIG").Total = 0 And Not (.Item("DNOM").Total = 0) Then
                            mDias = .Item("DNOM").Total

                        ElseIf Not (.Item("DVIG").Total = 0) And Not (.Item("DNOM").Total = 0) Then
                            mDias = .Item("DNOM").Total

                        End If
                        mDias += .Item("SEPD").Total + .Item("DPEND").Total

                        ' The base times 30, then over 30, is one daily base per day. Example:
                        ' base 100 and 15 days give an exempt limit of 1,500.
                        wComp = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        wComp /= 30

                        wComp *= mDias

                        Dim wOperador As Double = 0

                        .Item("45").Total = wOperador

                        If .Item("45").Capturado Then
                            ' A captured Cap1 is the amount, and all of it is treated as exempt in
                            ' 49 and EX49.
                            wOperador = .Item("45").Cap1 'Se agrega nueva variable para inicializar el importe manual (acumulado del movimiento vales despensa 072 y 073) 20/09/2014
                            .Item("45").Total = wOperador

                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = wOperador
                            .Item("49").Exento = wOperador
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else

                            Dim wImporteDiarioVales As Double
                            Dim wTabla = Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)
                            ' A type starting with S uses ValesDespensaSp. Any other type,
                            ' including an empty one, uses ValesDespensaCp.
                            If wTabla = "S" Then
                                wImporteDiarioVales = gPARAMS02.ValesDespensaSp
                            Else
                                wImporteDiarioVales = gPARAMS02.ValesDespensaCp
                            End If

                            'Cambio para que no salga error de negativo si faltas completas (20/02/2014)
                            wOperador = mTRABAJADOR.SueldoDiario * mDias * wImporteDiarioVales

                            ' The rate multiplies the daily wage. Example: SueldoDiario 400, 15
                            ' days and rate 0.1 give 600.
                            .Item("45").Total = wOperador

                            Dim wTopeExento As Double
                            ' The exempt part is the smaller of the amount and the limit. Example:
                            ' 600 against 1,500 is all exempt, while 2,000 against 1,500 leaves
                            ' 500 taxable in 49.
                            wTopeExento = IIf(.Item("45").Total <= wComp, .Item("45").Total, wComp)

                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = wTopeExento
                            .Item("49").Exento = wTopeExento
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
    ''' Sets concept 45A from a captured amount, and leaves it at zero when not captured. Cap2 is
    ''' taken as it is. Otherwise Cap1 is treated as a 30-day amount and scaled by the day count:
    ''' DVIG, DVAC, SEPD and DPEND, minus DAUS, plus DIASO. That result is held under 30 daily bases
    ''' rounded to whole units. All of it is taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ''hay 11 puestos sindicales donde estan los chicos(as) de la guarderia 
                    ''solo se paga a los consignados 
                    .Item("45A").Total = 0
                    mTRABAJADOR.LoadKardexBasico()

                    Dim diasmes As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim dias As Double
                    dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    dias = dias - .Item("DAUS").Total
                    dias = dias + .Item("DIASO").Total
                    Dim dias_y_prestaciones As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    dias_y_prestaciones = dias_y_prestaciones - mANUALES.Item("DAUS").AcumuladoMensual
                    dias_y_prestaciones = dias_y_prestaciones + mANUALES.Item("DIASO").AcumuladoMensual
                    Dim exento As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                    ' Math.Round with no mode sends halves to the even number, so 2,640.5 becomes
                    ' 2,640.
                    exento = Math.Round(exento, 0)
                    If .Item("45A").Capturado Then
                        If .Item("45A").Cap2 <> 0 Then
                            .Item("45A").Total = .Item("45A").Cap2
                        Else
                            'ENTIENDO QUE EL USO DEL IMPORTELETRA (CAP1) ES PARA INGRESAR COMO CONCEPTO MANUAL EL MONTO MENSUAL PAGADO
                            .Item("45A").Total = ((.Item("45A").Cap1 / 30) * dias)
                            If .Item("45A").Total > exento Then
                                .Item("45A").Total = exento
                            End If
                        End If
                    End If
                    mCONCEPTOS.Item("PGR1").Total += .Item("45A").Total
                    .Item("45A").Exento = 0
                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, concept 49Y takes the first non-zero of Cap1 to Cap3. Otherwise it takes the
    ''' 64 balance when one exists. With neither, Total keeps its earlier value.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If Not (mSALDOS.Item("64") Is Nothing) Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from a capture, as the first non-zero of Cap1 to Cap3; otherwise
    ''' Total is left as it is.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Overridable hook for the settlement income tax step, which hands everything to
    ''' CalculaISRFiniquitoIncisoC. The chain passes the settlement's AplicaPagoSubs flag and calls
    ''' it after the earnings, exempt and PGR1 totals are built.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53 takes a captured Cap1, otherwise 45's total with a negative value replaced by
    ''' zero, so it must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' When captured, concept 54B takes the first non-zero of Cap1 to Cap3. Otherwise, when a 54
    ''' balance exists, it is the 54 balance plus the 54A balance (zero if absent) plus twice the 42
    ''' total, minus what 54B has accumulated this year. Example: 3,000 + 3,000 + 2 × 250 − 0 =
    ''' 6,500.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FActual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                'EL PROPOSITO DE ESTE CONCEPTO, ES EL DE DEVOLVER AL TRABAJADOR LO QUE EL CASO EMITIO DE FONDO
                'SOBRANDO ASI QUE EXISTIERA UN AJUSTE A SU CARGO - ESTE CONCEPTO ESTA SIN USO.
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
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - FActual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 58, starting from zero so an unmatched case ends at zero. Uncaptured, it
    ''' applies only when DVIG is non-zero. The company and branch keys then choose between the flat
    ''' CuotaSindicalMonto, a share of wages, or a top-up against 58A.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim upValue As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("58").Total = 0

                    If .Item("58").Capturado Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        If .Item("DVIG").Total <> 0 Then
                            ' VB evaluates And before Or, so this is true in two cases. One is
                            ' category S with a non-zero CuotaSindicalMonto outside the listed
                            ' companies. The other is company 005 with any branch other than 005,
                            ' regardless of category or amount.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    ' Example: SueldoDiario 400 × 0.03 × 15 DNOM days = 180.
                                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                    ' This is twice the flat amount minus this month's accumulated
                                    ' 58A. Example: CuotaSindicalMonto 100 with 69 accumulated
                                    ' gives 131. It reads the accumulation, not the 58A total,
                                    ' which the next step in the chain sets.
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58A").AcumuladoMensual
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
    ''' Applies for companies 009 or 012, category S and at least one DNOM day. A capture gives
    ''' Cap1. Otherwise concept 58A tops this month's accumulation up to the fixed 69, so 40 already
    ''' taken gives 29. At 69 or more, or outside these cases, Total is not changed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same rule as the 58A step above to concept 58B, with the fixed 5: 2 already
    ''' taken gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 66 applies only while concept 56 has a non-zero total; otherwise it is zeroed. When
    ''' captured, the first non-zero of Cap1 to Cap3 is used, and with all zero the Cap1 fallback
    ''' gives zero. Uncaptured, it tops the bimonthly accumulation up to PolizaSeguroInfonavit: a
    ''' limit of 15 with 10 already taken gives 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' Counts sick-leave absences (type I) for DINCAP, unless a Cap1 value was captured.
    ''' TipoCorteIncapacidades A selects the period's cut dates, and any other value selects its
    ''' start and end dates. If the worker's last movement falls inside that window, counting starts
    ''' there: a window from day 1 to 15 with a movement on day 10 counts days 10 to 15. Rows are
    ''' counted, and with no absence table the count is zero.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        Dim TipoCorteFechaInicial As Date
                        Dim TipoCorteFechaFinal As Date
                        Dim ExpresionFiltro As String
                        Dim Ausentismos As DataTable
                        Dim dias_ausentismo As Integer = 0
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            TipoCorteFechaInicial = mPERIODO.FechaCorteInicial
                            TipoCorteFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            TipoCorteFechaInicial = mPERIODO.FechaInicial
                            TipoCorteFechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= TipoCorteFechaInicial And mTRABAJADOR.FechaUltimoMov <= TipoCorteFechaFinal Then
                            TipoCorteFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        Ausentismos = mTRABAJADOR.GetAusentismos
                        If Ausentismos IsNot Nothing Then
                            ExpresionFiltro = "(fecha_ausentismo>=#" & Format(TipoCorteFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(TipoCorteFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                            dias_ausentismo = Ausentismos.Select(ExpresionFiltro).Length
                        End If


                        .Item("DINCAP").Total = dias_ausentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIASF takes a captured Cap1. Otherwise, only when PagoVigencia is NO, it counts the rows of
    ''' gdtFALTAS whose cve146 equals the trimmed worker key and stores that count in both Cap1 and
    ''' Total. When PagoVigencia is not NO and nothing was captured, DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dias_faltas As Integer = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        Dim ExpresionFiltro As String
                        Dim TipoCorteFechaInicial As Date
                        Dim TipoCorteFechaFinal As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            TipoCorteFechaInicial = mPERIODO.FechaCorteInicial
                            TipoCorteFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            TipoCorteFechaInicial = mPERIODO.FechaInicial
                            TipoCorteFechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= TipoCorteFechaInicial And mTRABAJADOR.FechaUltimoMov <= TipoCorteFechaFinal Then
                            TipoCorteFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ExpresionFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                        dias_faltas = gdtFALTAS.Select(ExpresionFiltro).Length
                        ' Payroll type 1 is held to at most 6, so 8 rows give 6 while 4 rows stay
                        ' 4.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias_faltas > 6 Then dias_faltas = 6
                        .Item("DIASF").Cap1 = dias_faltas
                        .Item("DIASF").Total = dias_faltas

                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG as the worker's DiasTrabajados minus the vacation days in DVAC, so DVAC must be
    ''' set first. A non-zero Cap1 or a capture overrides this. When PagoConfianza is on, the type
    ''' is not SA and the period is a month end of at least 15 days, days worked above 15 are held
    ''' to 15 before DVAC is subtracted. The result is never below zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the Catch can include the worker key in its message.
        Dim mDTRA As CLS_TRABAJADORc
        Try
            mDTRA = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    'No se considera cuando se pone la cantidad de dias
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        'Cambio para que los trabajadores confianza se les pague sus incapacidades.
                        'Solo se le pagan a los trabajadores de confianza las incapacidades hasta 15 dias
                        If gPARAMS02.PagoConfianza = True Then
                            If mDTRA.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And mDTRA.DiasTrabajados > 15 Then
                                    ' Example: 17 days worked, DVAC 3 and a period of 16 days give
                                    ' 15 − 3 = 12. With 12 days worked the result is 12 − 3 = 9.
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mDTRA.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mDTRA.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mDTRA.DiasTrabajados - .Item("DVAC").Total
                        End If
                    End If
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mDTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts the worker's absences of types F, I, O, P, R, S and PE between the period's cut
    ''' dates, stores the count in DAUS and subtracts it from DVIG. DVIG is kept at zero or more, so
    ''' it must already be set. Example: DVIG 15 with 3 matching rows gives 12.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dias_ausentismos As Integer
        Dim Ausentismos As DataTable
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim MesCortePeriodo As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                    Dim AnioCortePeriodo As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                    ' January gives month 0, which wraps to 12 of the previous year.
                    If MesCortePeriodo <= 0 Then
                        MesCortePeriodo = 12
                        AnioCortePeriodo -= 1
                    End If
                    Dim FechaInicial As Date = CDate("23/" & MesCortePeriodo & "/" & AnioCortePeriodo)
                    Dim Fechafinal As Date = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)
                    Ausentismos = mTRABAJADOR.GetAusentismos
                    If Ausentismos IsNot Nothing Then
                        Dim ExpresionFiltro As String
                        ' Each matching row counts as one day, and with no absence table the count
                        ' stays zero.
                        ExpresionFiltro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        dias_ausentismos = Ausentismos.Select(ExpresionFiltro).Length
                    End If

                    .Item("DAUS").Total = 0
                    .Item("DAUS").Total = dias_ausentismos
                    .Item("DVIG").Total -= .Item("DAUS").Total 'Por el momento se deja el calculo normal que viene desde la proyeccion
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to whole units and records the difference in REDO. REDO is added to DEDU
    ''' so that PERC − DEDU still equals the rounded TOTA. Example: PERC 5,000 and DEDU 765.44 give
    ''' 4,234.56, rounded to 4,235. REDO is −0.44 and DEDU becomes 765.00.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim totaltruncado As Double
                ' Math.Round with no mode rounds halves to even, so an exact half goes to the even
                ' whole number.
                totaltruncado = Math.Round(.Item("TOTA").Total, 0)
                Dim redondeo As Double
                redondeo = .Item("TOTA").Total - totaltruncado
                ' Rounding the difference to 2 decimals keeps REDO at cents even when the
                ' subtraction leaves tiny binary remainders.
                redondeo = Math.Round(redondeo, 2)
                .Item("REDO").Total = redondeo

                .Item("TOTA").Total = totaltruncado
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs EXENTOS_INDEMNIZACION_G_. The chain calls this after concepts 32, 32A, 32B and 33 are
    ''' set, so it sees their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement for one worker in a fixed order. Later steps read totals that
    ''' earlier ones wrote, so moving a call can change the results. LiqPrestamos is only passed
    ''' through to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.calculo.finiquitos.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters come first, because the earnings below read day concepts such as DVAC,
            ' DVIG, DNOM and SEPD.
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
            ' The seventh-day count runs only for SEMANAL periods whose payroll type is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            'SI LLEVA PRIMA VACACIONAL DEBE LLEVAR SEPTIMO DÍA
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
            ' Earnings that add their taxable part to PGR1 must run before
            ' c_PGR1_PERCEPCION_GRAVADA_ further down.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation runs before the balance and the premium, so concept 21 can
            ' receive its days before p_21_PRIMA_VACACIONAL_FIN_ reads its Capturado flag.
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
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers are priced before d_53_VALES_DESPENSA_FIN copies 45's total into the
            ' deduction side.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The perception, exempt and taxable totals are built before the balance and deduction
            ' pass and the income tax step that follow.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '02/02/2018
            'Se coloca al final para que lea saldos liquidados en el descuento de INFONAVIT FALLANDO POR TASA 09
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag comes from the settlement record, not from the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '(14/05/2015) SE CONDICIONA PARA QUE SOLO CONSIDERE EL DESCUENTO DE INFONAVIT EN NOMINA, CUANDO EXISTAN DIAS DE NOMINA
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '03/02/2016 Se agrega condicionante por nuevo regla de plan de seguro INFONAVIT 
            'Solo se cobra si existen dias de NOMINA (dias trabajador)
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
            ' Perceptions are summed again after the deductions and provisions, followed by the
            ' deductions total and the payment step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '(14/04/2014) SE AGREGA METODO PARA CALCULO DE 2%
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' The routines defined in this class handle their own exceptions with a message box.
            ' This handler shows one more message and then uses Throw, which keeps the original
            ' stack trace, so the caller learns that the settlement failed.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub


End Class
