' Computes the amounts owed to a leaving worker, one routine per concept code, and runs them in a
' fixed order through ProcesarCalculoFiniquito. Every routine reads and writes entries of the same
' CLS_COLLECTION_CONCEPTOS, so later steps see the Totals that earlier steps left. The non-exempt
' part of each perception is added into the running PGR1, PGR2 or PGR3 entry, which the tax step
' later reads. Most routines follow one pattern: when Capturado is set, Cap1, Cap2 or Cap3 is used
' as typed; otherwise the amount is derived from the worker, the period, the settlement record,
' the saldos or gPARAMS02 settings. An error inside a routine is shown in a message box and the
' run goes on, except in the driver, which shows the error and also rethrows it.
Imports System
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Data
Imports System.Windows.Forms
Partial Public Class CLS_TALVIVEL_fin : Inherits CLS_TALVIVEL

    Dim OPERACION As String


    ''' <summary>
    ''' Pays Cap2 or Cap1 Sundays at SueldoDiario times the PrimaDominical rate. The Total is split
    ''' into an exempt part, capped at the chosen base times the number of Sundays, and a rest that
    ''' is added to PGR1. Cap2 is checked first and skips the exclusion checks; Cap1 goes through
    ''' them. Example: SueldoDiario 500, a rate of 0.25 and Cap1 2 give 250. With a base of 100 the
    ''' cap is 200, so EX19 and Exento are 200, and 50 goes to Gravado and to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The routine runs when either count is nonzero or the concept was captured.
                    ' If Capturado is set but both counts are zero, nothing is computed and Total
                    ' keeps its previous value.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If (.Item("19").Cap2 <> 0) Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA picks which daily base caps the exempt amount. IIf
                            ' evaluates both arguments, so both parameters are read either way.
                            Dim UMA_SMG_DF As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (UMA_SMG_DF * .Item("19").Cap2) Then
                                .Item("EX19").Total = (UMA_SMG_DF * .Item("19").Cap2)
                                ' PGR1 is accumulated with +=, so running this routine twice in
                                ' one calculation would count the excess twice.
                                .Item("PGR1").Total += (.Item("19").Total - (UMA_SMG_DF * .Item("19").Cap2))
                                .Item("19").Exento = (UMA_SMG_DF * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf (.Item("19").Cap1 <> 0) Then
                            ' A nonblank code excludes the worker only when it is a whole entry of
                            ' the comma-separated list.
                            If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaPrimaDominicalTT.Replace(" ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' An excluded worker gets Capturado cleared, and the routine
                                ' leaves before any Total is written, so the entry keeps whatever
                                ' Total it already held.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaPrimaDominicalDepto.Replace(" ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaPrimaDominicalPuesto.Replace(" ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is stored as DOMINGO is
                            ' excluded the same way. The comparison is exact after trimming, so
                            ' the case of the stored text matters.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim UMA_SMG_DF As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (UMA_SMG_DF * .Item("19").Cap1) Then
                                .Item("EX19").Total = (UMA_SMG_DF * .Item("19").Cap1)
                                .Item("PGR1").Total += (.Item("19").Total - (UMA_SMG_DF * .Item("19").Cap1))
                                .Item("19").Exento = (UMA_SMG_DF * .Item("19").Cap1)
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
    End Function

    ''' <summary>
    ''' Prices overtime for concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exempt cap,
    ''' filled in that order, and each taxed remainder is added to PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are reset here. 17, 18, EX17 and EX18 keep their prior
                ' values when their branches do not assign them, and EX17 is read by the cap check
                ' for 18 even when 17 is not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                ' valor doubles the exempt cap when concept 10's Cap1 is 9 or more. The same
                ' multiplier is reused for 17 and 18.
                Dim valor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 is a number of hours paid at double the hourly rate SueldoDiario/8;
                    ' Cap2 is a direct amount. When both are nonzero, or both are zero, neither
                    ' line runs and Total stays at the 0 set above. Example: SueldoDiario 400 and
                    ' Cap1 6 give 50 × 2 × 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    Dim Salario_MDF_UMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' tope is five times the chosen base times valor; with a base of 100 and valor
                    ' 1 it is 500.
                    Dim tope = Salario_MDF_UMA * 5 * valor
                    ' A worker earning no more than the base has the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If TRABAJADOR.SueldoDiario <= Salario_MDF_UMA Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Otherwise half of the amount is exempt, up to tope. Continuing the
                        ' example, half of 600 is 300, which is within 500, so EX10 is 300 and the
                        ' other 300 goes to PGR1. With a Total of 1,200 the exempt part would stop
                        ' at 500 and 700 would go to PGR1.
                        If .Item("10").Total / 2 <= tope Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = tope
                            .Item("PGR1").Total += .Item("10").Total - tope
                            .Item("10").Exento = tope
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Concept 11 is priced at triple the hourly rate for Cap1 hours. It has no
                    ' exempt part, so all of it is added to PGR1.
                    .Item("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    ' Concept 17 uses a day rate: Cap1 days at twice SueldoDiario, or Cap2 as a
                    ' direct amount.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    Dim Salario_MDF_UMA As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim tope = Salario_MDF_UMA * 5 * valor
                    If TRABAJADOR.SueldoDiario <= Salario_MDF_UMA Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt room left for 17 is tope minus what concept 10 already took.
                        ' Example: tope 500 and EX10 300 leave 200. A Total of 600 for 17 has a
                        ' half of 300, which exceeds that room, so EX17 is 200 and 400 goes to
                        ' PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= tope Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = tope - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = tope - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    Dim Salario_MDF_UMA As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim tope = Salario_MDF_UMA * 5 * valor
                    If TRABAJADOR.SueldoDiario <= Salario_MDF_UMA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 draws on the same tope, after both earlier exempt amounts
                        ' have been taken from it.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= tope Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = tope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = tope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' When the room is used up, EX18 is set to 0.01 instead of zero or a
                        ' negative value. Exento and the PGR1 addition keep the values computed
                        ' above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Works out the vacation days and amount owed at leaving. All of it is added to PGR1 with no
    ''' exempt part, and the day count is handed to concept 21. When captured, the amount is Cap1
    ''' days times SueldoDiario, or else Cap2 as an amount. Otherwise it is the pending balance from
    ''' GetSaldoDiasVacaciones plus PrestacionVacaciones/365 days for each day since the last
    ''' anniversary.
    ''' </summary>
    Function p_20A_VacacionesProporcion( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' Example: a balance of 3 days, PrestacionVacaciones 12 and 73 days since the
                    ' anniversary give 3 + 12/365 × 73 = 5.4 days. At SueldoDiario 300 that is a
                    ' Total of 1,620.
                    Dim dv As Double = TRABAJADOR.GetSaldoDiasVacaciones(TRABAJADOR.Clave.Trim)
                    Dim FechaUltimoAniversario As Date = fnUltimoAniversario(TRABAJADOR.FechaIngreso)
                    ' If the leaving date falls before the anniversary that fnUltimoAniversario
                    ' returns, the anniversary one year earlier is used, so the count starts at an
                    ' anniversary the worker actually reached.
                    If TRABAJADOR.FechaBaja < FechaUltimoAniversario Then FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                    ' The +1 counts both the anniversary day and the leaving day, so leaving on
                    ' the anniversary itself counts as 1 day.
                    Dim DiasTrabaAños As Integer = DateDiff(DateInterval.Day, FechaUltimoAniversario, TRABAJADOR.FechaBaja) + 1

                    Dim Vaca_dia As Double = (TRABAJADOR.PrestacionVacaciones / 365)
                    Dim Vaca_year As Double = dv
                    Vaca_year += ( _
                                    Vaca_dia _
                                    * DiasTrabaAños _
                                    )


                    Dim Vaca_Total As Double = Vaca_year * TRABAJADOR.SueldoDiario
                    Dim Prima_Total As Double = .Item("20A").Total * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days so that the step below can pass
                    ' them on to concept 21.
                    .Item("20A").Cap1 = Vaca_year
                    .Item("20A").Total = Vaca_Total
                    .Item("PGR1").Total += Vaca_Total

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If

                ' When concept 21 has no days and is not captured, it receives this day count and
                ' is marked captured. That sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' path, so this routine must run first, as the driver orders them. The copy also
                ' happens after the captured path above; if 20A was captured as an amount in Cap2,
                ' 0 days are copied.
                If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional prima vacacional routines by concept 21's
    ''' Capturado flag, which p_20A_VacacionesProporcion may have just set. On the captured path,
    ''' Cap2 is first overwritten with the worker's f_pvaca value, so a hand-typed Cap2 never
    ''' reaches p_21_PRIMA_VACACIONAL_CAPTURADA_.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Then
                    .Item("21").Cap2 = TRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the aguinaldo share owed at leaving and splits it against an annual exempt cap,
    ''' putting the excess into PGR2 instead of PGR1. When captured, Cap1 or Cap2 is taken as an
    ''' amount; unlike 20A, Cap1 here is not a number of days. The exempt split below applies to
    ''' captured and derived Totals alike.
    ''' </summary>
    Function p_30_AguinaldoProporcion(
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The year comes from the leaving date, not from the machine clock. Day and month
                    ' are both 01, so the parse does not depend on the culture's date order.
                    Dim FechaUltimoAniversario As Date = CType("01/01/" & TRABAJADOR.FechaBaja.Year.ToString, Date)
                    ' Counting starts at the later of January 1 and the hire date, so a worker
                    ' hired this year is counted from the hire date.
                    If TRABAJADOR.FechaIngreso >= FechaUltimoAniversario Then
                        FechaUltimoAniversario = TRABAJADOR.FechaIngreso
                    End If

                    Dim dtf As DataTable = TRABAJADOR.GetAusentismos()
                    Dim dtfr() As DataRow
                    Dim Filtro As String
                    Dim faltas As Integer

                    ' If GetAusentismos returns Nothing, faltas stays 0 and no days are
                    ' subtracted.
                    If Not dtf Is Nothing Then
                        ' Each absence row dated inside the counting window and having one of the
                        ' listed types takes one day off the count. The dates are written into the
                        ' DataTable expression as #MM/dd/yyyy# literals.
                        Filtro = "(fecha_ausentismo>=#" & Format(FechaUltimoAniversario, "MM/dd/yyyy") & "#) AND " & _
                                                       "(fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                       "(tipo_ausentismo IN ('F','P','X','S'))"

                        dtfr = dtf.Select(Filtro)
                        faltas = dtfr.Length
                    End If


                    ' Example: a DateDiff of 179 days less 5 absences is 174, plus 1 for the
                    ' inclusive end is 175. With PrestacionAguinaldo 15 that is 15/365 × 175 ≈
                    ' 7.19 days, and at SueldoDiario 300 about 2,157.53.
                    Dim Dias As Integer = DateDiff(DateInterval.Day, FechaUltimoAniversario, TRABAJADOR.FechaBaja)
                    Dias = Dias - faltas
                    ' Leaving before the window start sets the day count to 0 instead of a
                    ' negative number. Absences are subtracted before this check.
                    If TRABAJADOR.FechaBaja >= FechaUltimoAniversario Then
                        Dias = Dias + 1
                    Else
                        Dias = 0
                    End If


                    Dim AgStD As Double = TRABAJADOR.PrestacionAguinaldo / 365

                    Dim TotalDias As Integer = Dias
                    Dim Agui_Total = (AgStD * TotalDias * TRABAJADOR.SueldoDiario)


                    ' Cap1 is overwritten with the computed aguinaldo days, while Total holds the
                    ' money amount.
                    .Item("30").Cap1 = (AgStD * TotalDias)
                    .Item("30").Total = Agui_Total

                End If

                ' The exempt cap is 30 times the GetSalarioMinimo_ value, less what EX30 has
                ' already accumulated this year, floored at 0. Example: 100 × 30 = 3,000 less
                ' 1,000 accumulated leaves 2,000. A Total of 2,157.53 then gives EX30 2,000 and
                ' adds 157.53 to PGR2.
                Dim EX30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                EX30 = EX30 - mANUALES.Item("EX30").AcumuladoAnual
                EX30 = IIf(EX30 < 0, 0, EX30)

                If .Item("30").Total > EX30 Then
                    .Item("EX30").Total = EX30
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = EX30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' Here the whole amount is exempt, so the PGR2 addition is zero.
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 32 from the settlement record. The daily rate is SueldoDiario for any
    ''' ClaveFiniquito other than F05, and the entry's own Cap3 for F05. Sources are tried in order:
    ''' AntiguedadMonto, IndemnizacionMeses at 30 days each, IndeminizacionDias, then
    ''' AntiguedadDias. When all of them are zero, Total and Cap1 are left as they were. No exempt
    ''' or PGR split is made here; the driver calls c_EXENTOS_INDEMNIZACION_ afterwards.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32")
                ' Capturado only matters outside F05. An F05 settlement always takes the F05
                ' branch below, even when captured.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' When captured, Cap1 is days at SueldoDiario, and Cap2 or Cap3 is a direct
                    ' amount.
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
                        ' When an amount is given, Cap1 is back-derived as days; for example,
                        ' 12,000 at SueldoDiario 400 records 30 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Example: 3 months record Cap1 as 90, and at SueldoDiario 400 give a
                        ' Total of 36,000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' For F05, Cap3 acts as the daily rate; an amount of 12,000 with Cap3 400
                        ' records 30 days.
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * (.Cap3))
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = ((mFINIQUITO.IndeminizacionDias) * (.Cap3))
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = ((mFINIQUITO.AntiguedadDias) * (.Cap3))
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32A takes captured Cap1 or Cap2 as an amount. Otherwise it pays AntiguedadDias for
    ''' each year of Antiguedad at SueldoDiario. The whole Total, captured or derived, is added to
    ''' PGR3, and nothing is exempt.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SMG_MENSUAL As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' (AntiguedadDias/365) × (Antiguedad × 365) reduces to AntiguedadDias ×
                    ' Antiguedad. For example, 20 days and 4.5 years give 90 days, and at
                    ' SueldoDiario 400 a Total of 36,000.
                    mCONCEPTOS.Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = ((mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365))
                End If

                ' PGR3 collects this amount apart from PGR1 and PGR2.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is set only when captured, from Cap1 as an amount. Otherwise its Total is left
    ''' untouched, and no exempt or PGR split is made.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice the GetSalarioMinimo_ value. No
    ''' exempt or PGR split is made here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim SMG_MENSUAL As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' Example: a value of 150 caps the rate at 300, so SueldoDiario 500 is
                        ' paid at 300, while SueldoDiario 250 is paid at its own rate.
                        If mTRABAJADOR.SueldoDiario > (SMG_MENSUAL * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (SMG_MENSUAL * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    ' The derived amount is PrimaAntiguedad days per year, times Antiguedad years,
                    ' at the capped rate: 12 × 5 × 300 = 18,000. Cap1 stores the per-year days
                    ' here, whereas on the captured path Cap1 is the total number of days.
                    If mTRABAJADOR.SueldoDiario > (SMG_MENSUAL * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (SMG_MENSUAL * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 from captured Cap1, Cap2 or Cap3, or from the worker's saldo 54 plus this
    ''' run's concept 42. All of it is exempt, and EX44 starts with that amount. EX44 is assigned
    ''' here and added to by p_44A_LiquidacionFondoAhorroEmpresa, so this routine must run first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                    ' Without a saldo 54, Total and Exento keep whatever they held before concept
                    ' 42 is added to them.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Concept 42 is computed earlier in the driver by p_42_FondoAhorro.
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
    ''' Applies the same rules as concept 44 but uses saldo 54A, and it adds its exempt amount onto
    ''' the EX44 that p_44_LiquidacionFondoAhorroTrabajador set. Concept 42's Total is added on this
    ''' side as well, so with 5,300 from each side EX44 ends at 10,600.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Computes the pantry voucher amount for the month, caps it at a monthly limit, rounds it to a
    ''' whole amount, and records its exempt share.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                ' The day count is the sum of GetTrabajadorVigenteMesAnterior and
                ' GetTrabajadorVigenteMesActual for PERIODO.MesAcumula. DNOM takes that sum as a
                ' whole number, and VB's conversion rounds halves to even, so 30.5 becomes 30.
                Dim Dnomina_mesA As Double = TRABAJADOR.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                Dnomina_mesA += TRABAJADOR.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                Dim DNOM As Integer = (Dnomina_mesA)
                ' The monthly limit is 30 times the GetSalarioMinimo_ value, rounded to a whole
                ' number.
                Dim SalarioMinimoMensual As Double = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO)) * 30
                SalarioMinimoMensual = Math.Round(SalarioMinimoMensual, 0)

                Dim ValeMes As Double = 0
                ' Total is reset before any path runs, so with no captured amount and no days the
                ' concept ends at 0.
                CONCEPTOS.Item("45").Total = 0

                If CONCEPTOS.Item("45").Capturado Then
                    ValeMes = CONCEPTOS.Item("45").Cap1
                ElseIf Dnomina_mesA <> 0 Then
                    ' Only the first character of the worker type decides the rate: S uses
                    ' ValesDespensaSp, and anything else uses ValesDespensaCp. Example:
                    ' SueldoDiario 300, 30 days and a rate of 0.1 give 900.
                    Dim TipoTrabajador As String = Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1)
                    Dim PorcentajeVales As Double
                    If TipoTrabajador = "S" Then
                        PorcentajeVales = gPARAMS02.ValesDespensaSp
                        ValeMes = TRABAJADOR.SueldoDiario * DNOM * PorcentajeVales
                    Else
                        PorcentajeVales = gPARAMS02.ValesDespensaCp
                        ValeMes = TRABAJADOR.SueldoDiario * DNOM * PorcentajeVales
                    End If

                End If

                If ValeMes <> 0 Then
                    If ValeMes > SalarioMinimoMensual Then
                        ValeMes = SalarioMinimoMensual
                    End If
                    ' A fraction above 0.5 is rounded up and anything else is dropped, so 912.6
                    ' becomes 913 and 912.5 becomes 912.
                    If ValeMes - Decimal.Truncate(ValeMes) > 0.5 Then
                        ValeMes = Decimal.Truncate(ValeMes) + 1
                    Else
                        ValeMes = Decimal.Truncate(ValeMes)
                    End If

                    .Item("45").Total = ValeMes

                    ' After the cap above, Total cannot exceed the whole-number limit, so TOPE
                    ' equals Total and the PGR1 addition is zero. EXEN is increased by the same
                    ' exempt amount.
                    Dim TOPE As Double = IIf(.Item("45").Total <= SalarioMinimoMensual, .Item("45").Total, SalarioMinimoMensual)
                    .Item("EX49").Total = TOPE
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("49").Exento = TOPE
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero Cap is used; otherwise saldo 64 is used if present. If
    ''' neither applies, Total keeps its prior value. No exempt or PGR split is made here.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS("49Y")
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
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured amount is used. When not captured, Total keeps its prior value.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS("49Z")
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
    ''' Projects the month's income tax and subsidy from PGR1 and spreads the net over the payroll
    ''' sequences still left in the month. A positive net is written to 51.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
                                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The remaining sequences include the current one, so a 4-sequence month at sequence 3
            ' leaves 2. A current sequence beyond the month's count is clamped to 1, so the
            ' divisions below never divide by zero.
            Dim mSecuenciasRestantes As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If mSecuenciasRestantes <= 0 Then mSecuenciasRestantes = 1

            Dim PER1MS As Double
            Dim PER1M As Double
            Dim LimInfTabISPT As Double
            Dim CuoFijTabISPT As Double
            Dim PorLimInfExcTabISPRT As Double
            Dim ImporteExcedente As Double
            Dim SubsidioTab114 As Double
            Dim xImpuesto As Double

            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                PER1M = CONCEPTOS("PGR1").Total
            Else
                ' When PGR1 is not captured, this period's PGR1 is repeated over the remaining
                ' sequences and added to what the month has already accumulated; for example,
                ' 5,000 × 2 + 8,000 = 18,000. A captured PGR1 is used as the monthly base as it
                ' is.
                PER1MS = (CONCEPTOS("PGR1").Total) * (mSecuenciasRestantes)
                PER1M = (PER1MS + (ANUALES("PGR1").AcumuladoMensual))
            End If

            ' Each table row is looked up by the projected monthly base.
            Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PER1M)
            Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PER1M)
            Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PER1M)

            If CONCEPTOS.Item("IMP1").Capturado Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
            Else
                ' The tax on the base is (base − LimiteInferior) × Excedente% + CuotaFija, less
                ' the tax already accumulated this month. Example: 18,000 on a row with 15,000,
                ' 1,200 and 20% gives 1,800; less 1,000 already withheld, that leaves 800.
                LimInfTabISPT = Tabla113.LimiteInferior
                CuoFijTabISPT = (Tabla113.CuotaFija)
                PorLimInfExcTabISPRT = (Tabla113.Excedente) / 100
                ImporteExcedente = (PER1M) - LimInfTabISPT
                xImpuesto = ((ImporteExcedente * PorLimInfExcTabISPRT) + CuoFijTabISPT)
                CONCEPTOS.Item("IMP1").Total = (xImpuesto) - (ANUALES("IMP1").AcumuladoMensual)
            End If

            If CONCEPTOS.Item("CRED").Capturado Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
            Else

                ' The subsidy is the CuotaFija of the table-115 row, less the subsidy already
                ' accumulated.
                SubsidioTab114 = (Tabla115.CuotaFija)
                CONCEPTOS.Item("CRED").Total = (SubsidioTab114) - (ANUALES("CRED").AcumuladoMensual)
            End If

            ' The net and both of its components are divided by the remaining sequences, captured
            ' values included. With a net of 800 and 2 sequences, each period withholds 400.
            Dim RISPT As Double = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
            RISPT = (RISPT / (mSecuenciasRestantes))
            CONCEPTOS.Item("IMP1").Total = (CONCEPTOS.Item("IMP1").Total / (mSecuenciasRestantes))
            CONCEPTOS.Item("CRED").Total = (CONCEPTOS.Item("CRED").Total / (mSecuenciasRestantes))


            ' A positive net goes to 51; otherwise the negative net is placed in 51A.
            If RISPT > 0 Then
                CONCEPTOS.Item("51").Total = RISPT
                CONCEPTOS.Item("51A").Total = 0
            Else
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = RISPT
            End If

            ' Any nonzero 51A clears both entries, so a negative net leaves 51 and 51A at 0 unless
            ' one of them is captured below.
            If Not CONCEPTOS.Item("51A").Total = 0 Then
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = 0
            End If

            ' A captured 51 or 51A replaces the result and zeroes the other entry. 51A is checked
            ' last, so it wins when both are captured.
            If CONCEPTOS.Item("51").Capturado Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                CONCEPTOS.Item("51A").Total = 0
            End If

            If CONCEPTOS.Item("51A").Capturado Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                CONCEPTOS.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses captured Cap1; otherwise copies concept 45's Total as it stands when this routine is
    ''' called.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the amount for concept 54B from the savings fund saldos, with a captured Cap1, Cap2
    ''' or Cap3 taking precedence.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mHistorial As Double = (mANUALES.Item("54B").AcumuladoAnual)
            With mCONCEPTOS("54B")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                        ' The amount is both saldos plus twice this run's concept 42, less what
                        ' 54B has accumulated this year; for example, 5,000 + 5,000 + 2 × 300 −
                        ' 600 = 10,000. A missing 54A saldo counts as 0, but a missing 54 saldo
                        ' leaves Total unchanged.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0, mSALDOS.Item("54A").Saldo) + (CONCEPTOS.Item("42").Total * 2) - mHistorial
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worked days in DVIG from a captured value, or from DiasTrabajados less the vacation
    ''' days in DVAC, floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 is used even without Capturado, and a captured zero gives 0 days.
            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = (CONCEPTOS("DVIG").Cap1)
            ElseIf gPARAMS02.PagoConfianza Then
                ' Under PagoConfianza, a month-end period for a worker type other than SA caps the
                ' count at 15 when the period has at least 15 days and more than 15 days were
                ' worked. For example, 16 days worked and 2 of vacation give 13 instead of 14.
                If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                    If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                        CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
                    Else
                        CONCEPTOS("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total)
                    End If
                Else
                    CONCEPTOS("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total)
                End If
            Else
                CONCEPTOS("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total)
            End If

            If CONCEPTOS("DVIG").Total < 0 Then
                CONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the absences within the period's cut-off dates and subtracts them from DVIG, so DVIG
    ''' must already be set when this runs.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' Mes_ and Año_ step back one month, wrapping January to December of the previous
                ' year.
                Dim Mes_ As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
                Dim Año_ As Integer = PERIODO.FechaCorteFinal.Year.ToString
                If Mes_ <= 0 Then
                    Mes_ = 12
                    Año_ = Año_ - 1
                End If

                Dim inicio As Date = New Date(Año_, Mes_, 23)
                Dim fin As Date = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)

                Dim dta As DataTable = mTRABAJADOR.GetAusentismos()
                Dim dtar() As DataRow
                Dim Filtro As String
                Dim faltas As Integer

                If Not dta Is Nothing Then
                    ' Each absence row dated from FechaCorteInicial to FechaCorteFinal with one of
                    ' the listed types counts as one day. A table of Nothing leaves the count at
                    ' 0.
                    Filtro = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                                   "(fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                                   "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    dtar = dta.Select(Filtro)
                    faltas = dtar.Length
                End If

                CONCEPTOS("DAUS").Total = 0

                ' DVIG is reduced every time this routine runs, so it should run once, after DVIG
                ' is set.
                CONCEPTOS("DAUS").Total = faltas
                CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the difference as REDO inside DEDU, so that
    ''' PERC − DEDU still equals TOTA. Example: 10,234.56 rounds to 10,235, REDO is −0.44 and DEDU
    ''' drops by 0.44; 10,234.40 gives a REDO of 0.40. Math.Round rounds halves to even, so
    ''' 10,234.50 gives 10,234.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total

                Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim REDO As Double = .Item("TOTA").Total - TOTA
                REDO = Math.Round(REDO, 2)
                mCONCEPTOS("REDO").Total = REDO
                .Item("TOTA").Total = TOTA
                .Item("DEDU").Total += .Item("REDO").Total


            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exemption split of the indemnity concepts to EXENTOS_INDEMNIZACION_G_, and turns
    ''' any exception into a message box.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs each settlement step in the order the concepts depend on. Day counts come first, then
    ''' perceptions, and then the indemnity exemptions, once 32, 32A, 32B and 33 have their Totals.
    ''' After that come the savings funds, the PERC, EXEN and PGR1 totals, the tax, the other
    ''' deductions, the provisions and finally the payment totals.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO, _
                                    ByVal LiqPrestamos As Boolean)

        Try
            ' The day counts are computed before DNOM and before the perceptions that read them.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_, because it
            ' may fill concept 21's Cap1 and Capturado.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42_FondoAhorro runs before 44 and 44A, which add concept 42's Total. 44 runs
            ' before 44A because it assigns EX44, while 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The PERC, EXEN and PGR1 totals are formed before the tax step reads PGR1.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' LiqPrestamos is passed on to fnAplicaSaldoSyDeducciones together with the F mode
            ' flag.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' ISPTProyectaPeriodo selects the tax routine: 1 calls d_51_ISPT_, 2 calls
            ' d_51_ISPT_Proyecta, and 3 calls d_51_ISPT_ProyectaSUBSMen_FIN in this class. Any
            ' other value calls none of them.
            Select Case CInt(gPARAMS02.ISPTProyectaPeriodo)
                Case 1
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed after the deductions and provisions, before DEDU and the payment
            ' entries are formed.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Unlike the per-concept routines in this class, whose Catch blocks only show a
            ' message, the driver shows the error and rethrows it, so the caller sees the failure.
            Throw
        End Try
    End Sub


End Class
