' Computes a worker's settlement run one concept at a time, reading and writing Total, Exento,
' Gravado and the Cap fields of entries looked up by code in the shared concept collection.
' ProcesarCalculoFiniquito sets the order: day counters first, then perceptions, then the
' perception, exempt and taxable totals, then ISR and deductions, and finally provisions and the
' closing totals. Later methods read what earlier ones wrote. Examples are EX10 and EX17 feeding
' the overtime limits of 17 and 18, 20A handing its days to DVAC and 21, and 45 feeding deduction
' 53. PGR1 is a running taxable sum that several perception methods add to before
' c_PGR1_PERCEPCION_GRAVADA_ runs. Limits are built from gPARAMS02, mostly UMA_Diario or
' SalarioMinimoDf, chosen per concept by Exento_UMA or AplicaUma.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.TRABAJADOR

''' <summary>
''' Settlement versions of the formulas in CLS_CRYSTAL_NORVALIX_032. Each method reads and writes
''' entries of the concept collection by code. When Capturado is set, the Cap values are used in
''' place of the computed amount. Errors are shown in a message box and not rethrown, so callers
''' never see them.
''' </summary>
Public Class CLS_CRYSTAL_NORVALIX_032_fin
    Inherits CLS_CRYSTAL_NORVALIX_032
    Dim OPERACION As String

    ''' <summary>
    ''' Prices captured overtime for concepts 10, 11, 17 and 18 and splits each into exempt and
    ''' taxable parts. Concepts 10, 17 and 18 share one exempt limit: 17 subtracts what EX10 already
    ''' used, and 18 subtracts EX10 and EX17, so they must run in this order. Concept 11 is always
    ''' fully taxable. A worker at or below the minimum wage gets the whole amount exempt with no
    ''' limit. The function has no Return statement, so it returns 0.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADOR = mTRABAJADOR


                ' EX10 must start at zero, because 17 and 18 subtract it from their limits even
                ' when concept 10 was not captured in this run.
                .Item("10").Total = 0 'Horas extras dobles
                .Item("11").Total = 0 'Horas extras triples
                .Item("EX10").Total = 0
                ' The factor doubles every overtime limit in this method once Cap1 of concept 10
                ' reaches 9, for example 6 hours gives 1 and 12 hours gives 2. It is taken from
                ' concept 10 even when only 17 or 18 are captured.
                Dim FacDiario As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 is hours, each paid at an eighth of the daily wage doubled. With
                    ' SueldoDiario 400 and Cap1 3 that is 400 / 8 * 2 * 3 = 300. If Cap1 and Cap2
                    ' are both set, or both zero, neither branch runs and Total stays at the 0 set
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = t.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    ' A Cap2 amount with no hours is taken as the finished amount, with no rate
                    ' applied.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The limit is five base days times the factor. With a base of 100 that is 500
                    ' when the factor is 1, or 1000 when it is 2.
                    Dim LimiteExento10 As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FacDiario

                    ' At or below the minimum wage, all of the overtime is exempt and nothing is
                    ' added to PGR1, so Gravado ends at 0.
                    If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the amount is exempt while that half fits under the limit, and
                        ' the other half goes to PGR1. With Total 300 and limit 500, EX10 and
                        ' Exento are 150 and PGR1 grows by 150.
                        If .Item("10").Total / 2 <= LimiteExento10 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' The half exceeds the limit, so only the limit is exempt. With Total
                            ' 1200 and limit 500, EX10 is 500 and PGR1 and Gravado both get 700.
                            .Item("EX10").Total = LimiteExento10
                            .Item("PGR1").Total += .Item("10").Total - LimiteExento10
                            .Item("10").Exento = LimiteExento10
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Triple hours use Cap1 only, at three eighths of the daily wage each. For
                ' example, 400 / 8 * 3 * 2 = 300 for 2 hours, all of it added to PGR1 as taxable.
                If .Item("11").Capturado Then
                    .Item("11").Total = t.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Unlike concept 10, Cap1 here counts whole days at twice the daily wage: with
                ' SueldoDiario 400 and Cap1 1, Total is 800. Concept 17 is not reset at the top,
                ' so when it is not captured its entries keep whatever they held.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = t.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' Concept 17 uses its own Exento_UMA flag to pick the base, but the day factor
                    ' from concept 10.
                    Dim LimiteExento17 As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FacDiario

                    ' EX17 written here is read again by concept 18 as part of the limit already
                    ' used.
                    If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 must fit in what is left of the shared limit after EX10. With
                        ' limit 500, EX10 150 and Total 800, 400 + 150 = 550 exceeds 500, so the
                        ' else branch runs.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= LimiteExento17 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exempt part is the remainder of the limit after EX10. In the
                            ' example that is 500 - 150 = 350, and PGR1 and Gravado get 800 - 350
                            ' = 450.
                            .Item("EX17").Total = LimiteExento17 - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = LimiteExento17 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Same pricing as concept 17: Cap1 days at twice the daily wage, or a Cap2 amount
                ' taken as is.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = t.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim LimiteExento18 As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FacDiario
                    If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The third share of the limit: EX10 and EX17 are both subtracted. With
                        ' limit 500, EX10 150 and EX17 350, nothing is left, so any nonzero 18
                        ' takes the else branch with an exempt part of 0.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= LimiteExento18 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The exempt part is whatever the earlier two concepts left of the
                            ' limit, and the rest of Total is added to PGR1.
                            .Item("EX18").Total = LimiteExento18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = LimiteExento18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium, concept 19, from a count of Sundays: Cap2 first, then Cap1.
    ''' Each Sunday pays SueldoDiario times PrimaDominical. One base day per Sunday is exempt, and
    ''' the excess is added to PGR1. Only the Cap1 path applies the exclusion checks. When an
    ''' exclusion matches, the method clears Capturado and returns without touching Total, EX19,
    ''' Exento or Gravado.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                ' The block runs on any nonzero Cap1 or Cap2, even when Capturado is False.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                    ' A Cap2 count skips every exclusion check. With 2 Sundays, SueldoDiario 400
                    ' and PrimaDominical 0.25, Total is 2 * 400 * 0.25 = 200.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * t.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim LimiteExento19 As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The exempt cap is one base day per Sunday. With a base of 100 and 2
                        ' Sundays the cap is 200, so a Total of 300 gives EX19 200 and adds 100 to
                        ' PGR1.
                        If .Item("19").Total > LimiteExento19 * .Item("19").Cap2 Then

                            .Item("EX19").Total = LimiteExento19 * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (LimiteExento19 * .Item("19").Cap2)
                            .Item("19").Exento = LimiteExento19 * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr looks for the trimmed worker type anywhere inside the parameter
                        ' text, so the list is matched as one string and not split into items. The
                        ' department and position checks below work the same way.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, t.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, t.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, t.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose first or second rest day is Sunday gets no premium on the
                        ' Cap1 path.
                        If t.Descanso1.Trim() = "DOMINGO" Or t.Descanso2.Trim() = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' The same formula as the Cap2 path, using the Cap1 count of Sundays.
                        .Item("19").Total = .Item("19").Cap1 * t.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim LimiteExento19 As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The same per-Sunday exempt cap, with Cap1 as the count.
                        If .Item("19").Total > LimiteExento19 * .Item("19").Cap1 Then

                            .Item("EX19").Total = LimiteExento19 * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (LimiteExento19 * .Item("19").Cap1)
                            .Item("19").Exento = LimiteExento19 * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay, concept 20A, for the settlement. When captured, Cap1
    ''' days are paid at the daily wage, or the Cap2 amount is taken as is, and the result is added
    ''' to PGR1. Otherwise F09 looks up days by whole years of service, and every other code
    ''' prorates the yearly entitlement from the last anniversary. Every path ends by copying 20A's
    ''' Cap1 into DVAC and, when concept 21 is still empty, into 21's Cap1. That makes
    ''' p_21_PRIMA_VACACIONAL_FIN_ price the premium on these same days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer

        Dim t As CLS_TRABAJADORc = mTRABAJADOR

        With mCONCEPTOS

            Try

                ' On the captured path Total is not derived from Cap1 when Cap1 is 0, so DVAC and
                ' concept 21 below receive 0 days while a Cap2 amount is paid.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * t.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else

                    ' Every code other than F09 prorates from the most recent anniversary.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        Dim DiasVac As Integer

                        ' Clearing 21's Cap1 and Capturado lets the hand-off at the end fill them
                        ' from 20A. Cap3 of 21 is not cleared, so a nonzero Cap3 still blocks that
                        ' hand-off.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim DiasInasistencia As Double = 0

                        Dim FAnt As Date
                        ' If the leave date falls before the anniversary that fnUltimoAniversario
                        ' returns, the count steps back one year so it starts at the anniversary
                        ' before the leave date.
                        FAnt = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < FAnt Then
                            FAnt = DateAdd(DateInterval.Year, -1, FAnt)
                        End If

                        ' The count is inclusive of both ends, so a leave on the anniversary
                        ' itself counts as 1 day.
                        DiasVac = DateDiff(DateInterval.Day, FAnt, mFINIQUITO.FechaBaja) + 1

                        ' This is vacation days earned per calendar day. With PrestacionVacaciones
                        ' 12 it is about 0.03288, so 100 days earn about 3.288 days, and at
                        ' SueldoDiario 400 that pays about 1315.07.
                        Dim ValorDia As Double = t.PrestacionVacaciones / 365
                        Dim TotDias As Double
                        TotDias = DiasInasistencia
                        TotDias += ValorDia * DiasVac
                        Dim TotNom As Double = TotDias * t.SueldoDiario
                        Dim TotPri As Double = .Item("20A").Total * (t.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional days, because DVAC and concept 21 read them
                        ' from here.
                        .Item("20A").Cap1 = TotDias
                        .Item("20A").Total = TotNom
                        ' The whole amount goes to PGR1, since Exento is fixed at 0.
                        .Item("PGR1").Total += TotNom
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim DiasVac As Integer
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        ' The count is inclusive, from hire date to leave date, and is turned into
                        ' whole years just below.
                        DiasVac = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Whole years: 550 and 540 inclusive days both give 1. A result of 0
                        ' becomes 1 two lines down.
                        DiasVac \= 365
                        DiasVac = Convert.ToInt32(Decimal.Truncate(DiasVac))
                        DiasVac = IIf(DiasVac <= 0, 1, DiasVac)

                        Dim TotDias As Double = 0
                        '**** Vacaciones Diferentes ****
                        Dim dt_permisos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasVac)
                        ' FactoresDiferentes is queried with the company key and the year count,
                        ' and only the first row is read. A missing table or a null VACACIONES_DIF
                        ' gives 0 days. A table with no rows makes Rows(0) throw, and the error is
                        ' shown by the Catch.
                        If dt_permisos IsNot Nothing Then
                            Dim row As DataRow = dt_permisos.Rows(0)
                            TotDias = IIf(Not IsDBNull(row.Item("VACACIONES_DIF")), row.Item("VACACIONES_DIF"), 0)
                        End If

                        ' Cap1 receives the looked-up days so DVAC and concept 21 see them like
                        ' the prorated ones.
                        .Item("20A").Cap1 = TotDias
                        .Item("20A").Total = TotDias * t.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End If
                ' DVAC is overwritten on every path, including the captured one, so it always
                ' matches 20A's Cap1.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' The hand-off happens only while concept 21 has no Cap3, no Cap1 and no capture
                ' flag. Marking it Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured
                ' path with these days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance, concept 20B, at the daily wage and marks it fully
    ''' taxable. The balance is the captured Cap1, or, when PagaVac is "SI", the SALDO of the first
    ''' row for the worker in gdtVACACIONESSALDOS. With no capture, no row, or PagaVac other than
    ''' "SI", all three Cap fields and Total end at 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim finiquito As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

                Dim Row_VACACIONES_SALDOS As DataRow()
                ' These are Integer, so any fractional value assigned to them loses its fraction
                ' on conversion.
                Dim Saldo As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0


                If .Item("20B").Capturado Then
                    Saldo = .Item("20B").Cap1
                Else
                    If finiquito.PagaVac = "SI" Then
                        ' Only the first matching row is used. PRESTACION and DURACION are kept in
                        ' Cap2 and Cap3, but only SALDO affects the amount.
                        Row_VACACIONES_SALDOS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + finiquito.ClaveTrabajador + "'")
                        If Row_VACACIONES_SALDOS.Length > 0 Then
                            Saldo = Row_VACACIONES_SALDOS(0).Item("SALDO")

                            Prestacion = Row_VACACIONES_SALDOS(0).Item("PRESTACION")
                            Duracion = Row_VACACIONES_SALDOS(0).Item("DURACION")

                            .Item("20B").Cap1 = Saldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If

                ' These assignments run on every path. On the captured path they reset Cap2 and
                ' Cap3 to 0 and keep Cap1 only as the integer Saldo.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion

                ' With a balance of 6 days and SueldoDiario 400, Total is 2400, and all of it is
                ' Gravado.
                .Item("20B").Total = Saldo * t.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium, concept 21, is computed. When 21 is captured or has a
    ''' Cap3, the captured routine runs; otherwise the proportional one does. Because
    ''' p_20A_VacacionesProporcion marks 21 Capturado when it hands over its days, the captured
    ''' routine is the one that normally runs after it in the settlement chain.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                Else

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus, concept 30, and then splits it against a yearly exempt limit of
    ''' 30 base days. That limit is reduced by the EX30 already accumulated this year in the annual
    ''' collection. When captured, Cap1 or Cap2 is taken as an amount. Otherwise F09 looks up days
    ''' by whole years of service, and every other code prorates from the start of the leave year,
    ''' or from the hire date, minus certain absences.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer

        With mCONCEPTOS
            Dim t As CLS_TRABAJADOR = mTRABAJADOR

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
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        ' The year comes from FechaBaja. Day and month are both 01, so the parse
                        ' does not depend on the culture's date order.
                        Dim FechaEmpleado As Date = CDate("01/01/" + mFINIQUITO.FechaBaja.Year.ToString())

                        ' A worker hired during the leave year is counted from the hire date, not
                        ' from the first day of that year.
                        If mFINIQUITO.FechaIngreso >= FechaEmpleado Then
                            FechaEmpleado = mFINIQUITO.FechaIngreso
                        End If

                        ' Each absence row of type F, P, X or S dated within the counted span
                        ' removes one day from the bonus days.
                        Dim dt_ausentismo As DataTable = t.GetAusentismos()
                        Dim diasIncapacidad As Integer = 0
                        Dim filter As String
                        If dt_ausentismo IsNot Nothing Then
                            filter = "(fecha_ausentismo>=#" + Format(FechaEmpleado, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            diasIncapacidad = dt_ausentismo.Select(filter).Length
                        End If
                        ' The span is inclusive. For example, 181 days with 5 such absences leaves
                        ' 176 bonus days.
                        Dim DiasAgui As Integer = CInt(DateDiff(DateInterval.Day, FechaEmpleado, mFINIQUITO.FechaBaja) + 1) - diasIncapacidad
                        ' With PrestacionAguinaldo 15, 176 days earn 176 * 15 / 365 ≈ 7.233 days,
                        ' and at SueldoDiario 400 that is about 2893.15.
                        Dim ValDiario As Double = t.PrestacionAguinaldo / 365
                        Dim TotDias As Integer = DiasAgui
                        Dim TotNom As Double = ValDiario * TotDias * t.SueldoDiario

                        ' On this path Cap1 holds bonus days, while the captured branch above
                        ' reads Cap1 as the amount itself.
                        .Item("30").Cap1 = ValDiario * TotDias
                        .Item("30").Total = TotNom


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim DiasAgui As Integer

                        DiasAgui = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Whole years, as with vacations: 550 days is 1 year, and anything under
                        ' a year becomes 0 and then 1.
                        DiasAgui \= 365
                        DiasAgui = Convert.ToInt32(Decimal.Truncate(DiasAgui))
                        DiasAgui = IIf(DiasAgui <= 0, 1, DiasAgui)

                        Dim TotDias As Integer = 0
                        ' The same lookup as for F09 vacations, but reading AGUINALDO_DIF. A
                        ' missing table or a null value gives 0 days, and an empty table throws
                        ' into the Catch.
                        Dim dt_permisos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasAgui)
                        If dt_permisos IsNot Nothing Then
                            Dim row As DataRow = dt_permisos.Rows(0)
                            TotDias = IIf(Not IsDBNull(row.Item("AGUINALDO_DIF")), row.Item("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = TotDias
                        .Item("30").Total = TotDias * t.SueldoDiario
                    End If
                End If

                ' Thirty base days: with a base of 100 the yearly limit is 3000.
                Dim LimiteExento30 As Double =
                    IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The limit shrinks by what was already exempt this year. If 1000 was exempt
                ' before, 2000 remains, and a negative result is clamped to 0 just below.
                LimiteExento30 = LimiteExento30 - mANUALES.Item("EX30").AcumuladoAnual

                LimiteExento30 = IIf(LimiteExento30 < 0, 0, LimiteExento30)

                ' There are three cases. Above a positive limit, the limit is exempt: 2893.15
                ' against 2000 leaves 893.15 Gravado. At or under it, everything is exempt. With
                ' no limit left, everything is taxable.
                If .Item("30").Total > LimiteExento30 And LimiteExento30 > 0 Then
                    .Item("EX30").Total = LimiteExento30
                    .Item("30").Exento = LimiteExento30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= LimiteExento30 And LimiteExento30 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf LimiteExento30 = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes the indemnification, concept 32, and sets only Cap1 and Total, with no exempt split
    ''' here. For codes other than F05, a captured Cap1 is days at the daily wage and Cap2 or Cap3
    ''' are amounts. Uncaptured amounts come from the settlement record in this priority:
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. For F05 the same
    ''' priority is used, captured or not, but the daily rate is 32's own Cap3 instead of
    ''' SueldoDiario. When every source is zero, the entry keeps what it held.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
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
                    ' A given amount is kept as the total, and Cap1 shows the days it represents.
                    ' For example, 12000 at SueldoDiario 400 gives Cap1 30.
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        ' Months count as 30 days each: 3 months gives Cap1 90 and Total 90 * 400
                        ' = 36000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05, Cap3 of concept 32 stands in for the daily wage in every formula
                    ' below, so it has to be set before this method runs.
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from years of service and marks it fully taxable. When captured, Cap1
    ''' gives the years and Cap2 the total. Otherwise the years are AntiguedadDias / 365, rounded up
    ''' when the fraction is 0.49 or more. The amount is then recomputed whenever the code is F03 or
    ''' the worker's Antiguedad is at least 15, and this also overwrites a captured Total. In any
    ''' other case the Total keeps its captured or earlier value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim LimiteExento As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim AntDias As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                AntDias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                AntDias = mFINIQUITO.AntiguedadDias
                AntDias = (AntDias / 365)
                ' For example, 2010 days is about 5.507 years and rounds up to 6. 2000 days is
                ' about 5.479 years and stays fractional, because the else branch keeps the raw
                ' quotient, not a truncated one.
                If (AntDias - Convert.ToDouble(Decimal.Truncate(AntDias))) >= 0.49 Then
                    AntDias = Decimal.Add(Decimal.Truncate(AntDias), 1)
                Else
                    AntDias = (mFINIQUITO.AntiguedadDias / 365)
                End If
            End If

            If (AntDias > 0) Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 becomes years times Antiguedad times 365. With years 6 and Antiguedad
                    ' 5.5 that is 6 * 2007.5 = 12045, and Total is 12045 * SueldoDiario.
                    mCONCEPTOS.Item("32A").Cap1 = (AntDias * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                ' This check is made separately from the F03 check. When both hold, the same
                ' values are simply written twice.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = (AntDias * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0

            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B takes its captured Cap1 as the total. Without a capture the entry is left
    ''' untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium, concept 33, with the daily rate capped at twice the base:
    ''' with a base of 100, a SueldoDiario of 400 is paid at 200. When captured, Cap1 days are paid
    ''' at the capped rate, or the Cap2 amount is taken as is. When not captured, the premium is
    ''' computed only for code F03 or a worker Antiguedad of 15 or more, and the entry is otherwise
    ''' left as it was.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        Try
            Dim LimiteExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The comparison is strict, so a wage exactly equal to twice the base is paid
                    ' at the wage itself.
                    If mTRABAJADOR.SueldoDiario > (LimiteExento * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (LimiteExento * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim AntDias As Double

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Years come from the settlement record's Antiguedad: a fraction of 0.49 or
                    ' more rounds up, and anything less is truncated, unlike 32A, which keeps the
                    ' fraction.
                    AntDias = mFINIQUITO.Antiguedad
                    If (AntDias - Convert.ToDouble(Decimal.Truncate(AntDias))) >= 0.49 Then
                        AntDias = Decimal.Add(Decimal.Truncate(AntDias), 1)
                    Else
                        AntDias = Decimal.Truncate(AntDias)
                    End If

                    If mTRABAJADOR.SueldoDiario > (LimiteExento * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total is rate times PrimaAntiguedad per year times years. With rate 200,
                        ' PrimaAntiguedad 12 and 7.6 years rounded to 8, that is 200 * 12 * 8 =
                        ' 19200, and Cap1 shows the per-year days.
                        mCONCEPTOS.Item("33").Total = (LimiteExento * 2) * mFINIQUITO.PrimaAntiguedad * AntDias
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AntDias
                    End If
                End If

                ' The gate reads the worker's Antiguedad, while the rounding inside reads the
                ' settlement record's. When F03 also applies, the same values are written again.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    AntDias = mFINIQUITO.Antiguedad
                    If (AntDias - Convert.ToDouble(Decimal.Truncate(AntDias))) >= 0.49 Then
                        AntDias = Decimal.Add(Decimal.Truncate(AntDias), 1)
                    Else
                        AntDias = Decimal.Truncate(AntDias)
                    End If

                    If mTRABAJADOR.SueldoDiario > (LimiteExento * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (LimiteExento * 2) * mFINIQUITO.PrimaAntiguedad * AntDias
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AntDias
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 40B takes its captured Cap1 as the amount, and otherwise keeps the Total left by
    ''' p_40_PremioPuntualidad, which runs just before it in the settlement chain.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                ' PGR1 takes 40B's Total whether or not it is captured.
                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later in the chain and adds to 40B, and
                ' that later amount is not added to PGR1 through 40B.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A takes Cap2 when nonzero, otherwise Cap1, and is fully taxable and added to PGR1
    ''' whether captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' 53E is mirrored only when 41A is captured. Otherwise 53E keeps whatever
                    ' value it already had.
                    .Item("53E").Total = .Item("41A").Total 'La Puntualidad y Asistencia aplica descuento sobre sus bases
                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer


        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                ' Cap1 days are paid at the daily wage, and the amount is also added to 40B as
                ' fully taxable.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * t.SueldoDiario
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates the worker's savings fund, concept 44, as a fully exempt amount and sets EX44 to
    ''' it. When captured, the first nonzero of Cap1, Cap2 and Cap3 is the amount. Otherwise the
    ''' amount is the savings balance 54 plus this run's contribution in concept 42.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44, so this method must run before it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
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
                    ' Without a 54 balance, Total and Exento are not reset, so the 42 amount below
                    ' is added to whatever they already held.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If


                    ' With a balance of 5000 and 42 at 250, Total and Exento are 5250, and EX44
                    ' becomes 5250.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The company side of the savings fund, concept 44A, uses balance 54A plus concept 42 and is
    ''' fully exempt. Unlike p_44_LiquidacionFondoAhorroTrabajador it adds to EX44 instead of
    ''' replacing it. With 5250 already there, a 54A balance of 5000 and 42 at 250, EX44 ends at
    ''' 10500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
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
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers, concept 45, and copies the amount into concept 49, which carries the
    ''' exempt and taxable split. A captured Cap1 is fully exempt. A computed amount is exempt only
    ''' up to one base day per counted day. Deduction 53 later copies 45's Total, so this method
    ''' must run before d_53_VALES_DESPENSA_FIN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            Dim p As CLS_PERIODO = mPERIODO
            Dim t As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(t.Clave.Trim(), p.Ejercicio, p.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(t.Clave.Trim(), p.Ejercicio, p.MesAcumula)

                Dim diasT As Integer
                ' The day count is DNOM whenever it is nonzero, and DVIG only when DNOM is zero.
                ' When both are zero, diasT keeps its default of 0.
                If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                    diasT = mCONCEPTOS.Item("DVIG").Total
                ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                    diasT = mCONCEPTOS.Item("DNOM").Total
                ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                    diasT = mCONCEPTOS.Item("DNOM").Total
                End If

                ' Seventh days and pending days are added, and CInt rounds to the nearest whole
                ' day. For example, DNOM 15, SEPD 2 and DPEND 1 give 18.
                diasT = CInt(diasT + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)

                ' Multiplying by 30 and then dividing by 30 on the next line leaves one base day
                ' per counted day: with a base of 100 and 18 days the limit is 1800.
                Dim LimiteExento45 As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                LimiteExento45 = LimiteExento45 / 30 * diasT


                Dim ValTotal As Double

                mCONCEPTOS.Item("45").Total = 0

                If mCONCEPTOS.Item("45").Capturado Then
                    ValTotal = mCONCEPTOS.Item("45").Cap1
                    mCONCEPTOS.Item("45").Total = ValTotal
                    mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                    mCONCEPTOS.Item("EX49").Total = ValTotal
                    mCONCEPTOS.Item("49").Exento = ValTotal
                    mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                Else
                    Dim ValDiario As Double
                    ' A worker type starting with "S" uses ValesDespensaSp, and every other type
                    ' uses ValesDespensaCp. The parameter acts as a multiplier on wage times days:
                    ' 400 * 18 * 0.1 = 720, under 1800, so everything is exempt.
                    If Mid(t.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ValDiario = gPARAMS02.ValesDespensaSp
                    Else
                        ValDiario = gPARAMS02.ValesDespensaCp
                    End If
                    ValTotal = t.SueldoDiario * diasT * ValDiario
                    mCONCEPTOS.Item("45").Total = ValTotal

                    Dim TotalVales45 As Double

                    ' The exempt part is the lesser of the amount and the limit. An amount of 2000
                    ' against 1800 leaves 200 Gravado on concept 49.
                    TotalVales45 = IIf(mCONCEPTOS.Item("45").Total <= LimiteExento45, mCONCEPTOS.Item("45").Total, LimiteExento45)

                    mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                    mCONCEPTOS.Item("EX49").Total = TotalVales45
                    .Item("49").Exento = TotalVales45
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR.Clave.Trim() + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes complementary vouchers, concept 45A, as a fully taxable amount added to PGR1. A
    ''' captured Cap2 is used as is. Otherwise a monthly Cap1 is prorated by counted days only for
    ''' company "003", capped at thirty base days. Every other case leaves 45A at the 0 set at the
    ''' start.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mCONCEPTOS

                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim AC As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim p As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0

                t.LoadKardexBasico()

                ' The month length of the period's start date is the divisor for non-"C"
                ' categories, so the same Cap1 prorates differently in 30- and 31-day months.
                Dim PeriodoDays As Double = Date.DaysInMonth(DateAndTime.Year(p.FechaInicial), DateAndTime.Month(p.FechaInicial))

                Dim diasT As Double
                ' Counted days are worked, vacation, seventh and pending days, minus absences,
                ' plus solidarity leave days. This needs DVAC from p_20A_VacacionesProporcion,
                ' which runs earlier in the settlement chain.
                diasT = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                diasT = diasT - .Item("DAUS").Total
                diasT = diasT + .Item("DIASO").Total

                Dim CapturadoMes As Double
                CapturadoMes = AC.Item("DVIG").AcumuladoMensual + AC.Item("DVAC").AcumuladoMensual + AC.Item("SEPD").AcumuladoMensual + AC.Item("DPEND").AcumuladoMensual
                CapturadoMes = CapturadoMes - AC.Item("DAUS").AcumuladoMensual
                CapturadoMes = CapturadoMes + AC.Item("DIASO").AcumuladoMensual

                Dim LimiteExento45A As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                ' With a base of 100, thirty days gives a limit of 3000. The rounding to whole
                ' units happens before the comparison.
                LimiteExento45A = Math.Round(LimiteExento45A, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else

                        If t.ClaveCompania.Trim() = "003" Then
                            If t.CategoriaFactor.Trim() = "C" Then
                                ' Category "C" always divides by 30. For example, Cap1 3000 over
                                ' 20 counted days is 3000 / 30 * 20 = 2000, while a 31-day month
                                ' for another category gives 3000 / 31 * 20 ≈ 1935.48.
                                .Item("45A").Total = ((.Item("45A").Cap1 / 30) * diasT)
                            Else
                                .Item("45A").Total = ((.Item("45A").Cap1 / PeriodoDays) * diasT)
                            End If
                        End If
                        ' The cap applies only on the Cap1 path. A Cap2 amount is never capped.
                        If .Item("45A").Total > LimiteExento45A Then .Item("45A").Total = LimiteExento45A
                    End If
                End If


                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes the first nonzero of Cap1, Cap2 and Cap3 when captured, otherwise the
    ''' balance 64. Without that balance it keeps what it held, and no exempt split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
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
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from a capture, using the first nonzero of Cap1, Cap2 and Cap3.
    ''' Without a capture the entry is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes settlement ISR to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, with AplicaPagoSubs taken
    ''' from the settlement record by the caller. Being Overridable, a derived class can replace the
    ''' whole calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes its captured Cap1, or else mirrors food voucher 45, with a negative 45
    ''' giving 0. It therefore needs p_45_ValesDespensa_FIN to have run.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the savings fund to the worker, concept 54B. When captured, the first nonzero Cap is
    ''' the amount. Otherwise the amount is balances 54 and 54A plus twice this run's concept 42,
    ''' minus what 54B already paid this year. For example, 5000 + 5000 + 2 * 250 - 2000 = 8500.
    ''' Without a 54 balance the entry is left untouched.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Try
            Dim FAAcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - FAAcumuladoAnual
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues, concept 58, starting from 0. A captured Cap1 wins. Otherwise dues apply
    ''' only when DVIG is nonzero. A flat CuotaSindicalMonto applies first for category "S" outside
    ''' the listed companies, or for company "005" outside branch "005". Other category "S" workers
    ''' follow company rules: "003" pays 3% per payroll day and "009" pays twice the monthly amount
    ''' minus this month's accumulated 58A. Any other case leaves 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim AC As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim LimiteExento58 As Double

                LimiteExento58 = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' The two halves of the Or are evaluated as (category "S", nonzero amount
                        ' and company not listed) Or (company "005" and branch not "005"). Company
                        ' "009" is in the list, so it reaches its own rule below.
                        If (t.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (t.ClaveCompania.Trim() <> "001" And t.ClaveCompania.Trim() <> "002" And t.ClaveCompania.Trim() <> "003" And t.ClaveCompania.Trim() <> "004" And t.ClaveCompania.Trim() <> "006" And t.ClaveCompania.Trim() <> "012" And t.ClaveCompania.Trim() <> "009")) Or (t.ClaveCompania.Trim() = "005" And t.ClaveSucursal.Trim() <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ElseIf t.CategoriaFactor.Trim() = "S" Then

                            'Cuota del 3% sobre el sueldo diario por dias de nomina
                            If t.ClaveCompania.Trim() = "003" Then
                                ' With SueldoDiario 400 and DNOM 15 this is 400 * 0.03 * 15 = 180.
                                .Item("58").Total = (t.SueldoDiario * 0.03) * .Item("DNOM").Total
                            End If

                            If t.ClaveCompania.Trim() = "009" And .Item("DNOM").Total > 0 Then
                                ' With CuotaSindicalMonto 100 and 40 already accumulated in 58A
                                ' this month, the deduction is 200 - 40 = 160.
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts concept 58A only for companies "009" and "012", category "S" and at least one
    ''' payroll day. A captured Cap1 wins. Otherwise the deduction tops up this month's accumulated
    ''' amount to 69: with 40 accumulated it is 29. When the month already reached 69, Total is not
    ''' reset and keeps what it held.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mCONCEPTOS
                Dim AC As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                If ((t.ClaveCompania.Trim() = "009") Or (t.ClaveCompania.Trim() = "012")) AndAlso (t.CategoriaFactor.Trim() = "S" And .Item("DNOM").Total >= 1) Then

                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        If AC.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - AC.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 58A for concept 58B, topping up this month's accumulated amount
    ''' to 5. With 2 accumulated it deducts 3, and at 5 or more Total is left as it was.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                Dim AC As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                If ((t.ClaveCompania.Trim() = "009") Or (t.ClaveCompania.Trim() = "012")) AndAlso (t.CategoriaFactor.Trim() = "S" And .Item("DNOM").Total >= 1) Then


                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If AC.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - AC.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts concept 66 only when concept 56 has a nonzero Total in this run, and sets it to 0
    ''' otherwise. A capture uses the first nonzero Cap. Otherwise it charges what is missing from
    ''' this bimester's accumulated amount to reach PolizaSeguroInfonavit: with 15 as the policy and
    ''' 10 accumulated it charges 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                Dim AC As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' All three Cap fields are zero at this point, so this sets Total to
                            ' 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If (AC.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - AC.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 takes its captured Cap1. Without a capture the entry is left untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability days, DINCAP, as the absence rows of type 'I' within the cut window, one
    ''' day per row. TipoCorteIncapacidades "A" uses the period's cut dates, and any other value
    ''' uses its start and end dates. A last movement inside the window moves the start to that
    ''' date. Without an absence table the count is 0, and a capture replaces it with Cap1.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim DiasInc As Integer = 0
            If C.Item("DINCAP").Capturado Then
                C.Item("DINCAP").Total = C.Item("DINCAP").Cap1
            Else
                Dim CorteInicial As Date
                Dim CorteFinal As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    CorteInicial = p.FechaCorteInicial
                    CorteFinal = p.FechaCorteFinal
                Else
                    CorteInicial = p.FechaInicial
                    CorteFinal = p.FechaFinal
                End If
                ' Both ends are inclusive. For example, a last movement on the third day of the
                ' window drops any disability rows on the first two days.
                If t.FechaUltimoMov >= CorteInicial And t.FechaUltimoMov <= CorteFinal Then
                    CorteInicial = t.FechaUltimoMov
                End If
                Dim dt_ausentismo As DataTable = t.GetAusentismos()
                If dt_ausentismo IsNot Nothing Then
                    Dim filter As String = "(fecha_ausentismo>=#" + Format(CorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(CorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
                    DiasInc = dt_ausentismo.Select(filter).Length
                End If
                C.Item("DINCAP").Total = DiasInc
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days, DIASF. A capture uses Cap1. Otherwise the count is made
    ''' only when PagoVigencia is "NO", and it is the number of rows in gdtFALTAS whose cve146
    ''' equals the worker key. For ClaveTipoNomina "1" the count is capped at 6, so 8 rows give 6.
    ''' When PagoVigencia is not "NO" and there is no capture, DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim DiasFaltas As Integer = 0
            If C.Item("DIASF").Capturado Then
                C.Item("DIASF").Total = C.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sqlAusent As String
                    Dim CorteInicial As Date
                    Dim CorteFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        CorteInicial = p.FechaCorteInicial
                        CorteFinal = p.FechaCorteFinal
                    Else
                        CorteInicial = p.FechaInicial
                        CorteFinal = p.FechaFinal
                    End If
                    If t.FechaUltimoMov >= CorteInicial And t.FechaUltimoMov <= CorteFinal Then
                        CorteInicial = t.FechaUltimoMov
                    End If

                    ' The filter uses only the worker key, so every row for the worker in
                    ' gdtFALTAS counts, whatever its date.
                    sqlAusent = "(cve146='" + t.Clave.Trim() + "')"
                    DiasFaltas = MOD_TABLAS.gdtFALTAS.Select(sqlAusent).Length
                    If (t.ClaveTipoNomina.Trim() = "1" And DiasFaltas > 6) Then
                        DiasFaltas = 6
                    End If

                    C.Item("DIASF").Cap1 = DiasFaltas
                    C.Item("DIASF").Total = DiasFaltas
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days, DVIG, as DiasTrabajados minus vacation days. When PagoConfianza is
    ''' set, for worker types other than "SA" in a month-end period, the count is held to 15 once
    ''' both the period and the worked days exceed 15. For example, 16 worked days with DVAC 3 gives
    ''' 15 - 3 = 12. A nonzero Cap1 or a capture overrides all of this, and negative results become
    ''' 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' A nonzero Cap1 is used even when Capturado is False.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If t.TipoTrabajador.Trim() <> "SA" And p.IsMesFin Then
                            If p.Dias >= 15 And t.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - mCONCEPTOS.Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = t.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = t.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = t.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                    End If
                End If

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + t.Clave.Trim() + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE within the cut window into DAUS, one
    ''' day per row, and subtracts them from DVIG, clamping at 0. Because DVIG is reduced in place,
    ''' calling this twice subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mTRABAJADOR
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim p As CLS_PERIODO = mPERIODO
                Dim Mes_anterior As Integer
                Dim Ejercicio As Integer
                Dim FechI_ant As Date
                Dim FechF_ant As Date

                Mes_anterior = CInt(p.FechaCorteFinal.Month.ToString()) - 1
                Ejercicio = p.FechaCorteFinal.Year.ToString()

                If (Mes_anterior <= 0) Then
                    Mes_anterior = 12
                    Ejercicio = Ejercicio - 1
                End If

                FechI_ant = CDate("23" & "/" & Mes_anterior & "/" & Ejercicio)
                FechF_ant = CDate("22" + "/" + p.FechaCorteFinal.Month.ToString() + "/" + p.FechaCorteFinal.Year.ToString())
                'Traer los ausentismos para calcular DESCUENTOS

                Dim dt_ausentismo As DataTable = .GetAusentismos()
                Dim filter As String
                Dim TotDias As Integer
                ' Without an absence table, TotDias keeps its default of 0.
                If dt_ausentismo IsNot Nothing Then
                    filter = "(fecha_ausentismo>=#" + Format(p.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(p.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    TotDias = dt_ausentismo.Select(filter).Length
                End If

                c.Item("DAUS").Total = 0
                c.Item("DAUS").Total = TotDias

                c.Item("DVIG").Total -= c.Item("DAUS").Total
                If c.Item("DVIG").Total < 0 Then
                    c.Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes net pay as perceptions minus deductions, rounded to whole units. The cents removed
    ''' go to REDO and are added to deductions, so PERC minus DEDU still equals TOTA. For example,
    ''' 1234.56 becomes 1235 with REDO -0.44, which lowers DEDU by 0.44. Math.Round rounds halves to
    ''' even, so 1234.5 becomes 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim NomE As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo As Double = .Item("TOTA").Total - NomE
                Redondeo = Math.Round(Redondeo, 2)

                .Item("REDO").Total = Redondeo

                .Item("TOTA").Total = NomE

                .Item("DEDU").Total += .Item("REDO").Total
            End With
            ' The error path also returns 0, the default value of the Integer result.
            Return 0

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the exempt split of the indemnification concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order: day counters, perceptions, the
    ''' three perception totals, deductions with ISR, then provisions and the final totals. The
    ''' order matters because later steps read entries written earlier, for example 40B before 41C,
    ''' 45 before 53, and PERC, EXEN and PGR1 before ISR. The shown steps catch their own errors, so
    ''' the chain goes on after one of them fails. This Catch sees only exceptions that escape a
    ''' step, and those stop the remaining calls.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            ' The day counters run first, because every perception below reads them. DVAC is
            ' counted before DVIG.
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

            ' The seventh-day counter runs only for weekly periods whose payroll type is not "6".
            If (mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6") Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument passed to the shared perception routines selects their settlement
            ' behaviour.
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

            ' Overtime runs after the salary and compensation concepts, and it adds its taxable
            ' halves directly to PGR1.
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
            ' p_20A_VacacionesProporcion overwrites DVAC after the day counters have run. The
            ' counters above saw the earlier DVAC, while p_45A_ComplementoVales_FIN_ below sees
            ' 20A's days. It also must run before p_21_PRIMA_VACACIONAL_FIN_, because it hands its
            ' days to concept 21.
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

            ' The year-end bonus reads EX30 from the annual collection to shrink its yearly exempt
            ' limit.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' The indemnification exempt step runs only after 32, 32A, 32B and 33 all have their
            ' totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B adds itself to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ adds 41C onto
            ' 40B further down.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Food vouchers run after p_42_FondoAhorro and before deduction 53, which copies 45's
            ' Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The perception, exempt and taxable totals are computed here, after every perception,
            ' because the ISR step below works from them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Settlement ISR runs after the taxable total and before the other deductions, with
            ' the subsidy flag taken from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)  '<----- ISPT PROYECTADO SUBSIDIO AL EMPLEO MENSUALIZADO FINIQUITO
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit and, below, its insurance run only when DVIG is positive.
            ' d_66_SEGURO_VIVIENDA_FIN_ also needs concept 56 from d_56_CreditoInfonavit to charge
            ' anything.
            If (mCONCEPTOS.Item("DVIG").Total > 0) Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Union dues read this month's accumulated 58A from the annual collection, not the
            ' current run's 58A computed on the next line.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If (mCONCEPTOS.Item("DVIG").Total > 0) Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The provisions run after all deductions, and PERC, DEDU and the electronic payroll
            ' totals are then recomputed so they include every concept set above.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub


End Class
